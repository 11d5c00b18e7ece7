''' <summary>
''' Tests three model-editing actions: automatic naming, the check with the CHANGE_MODEL option, and
''' copying of inherited methods. Automatic naming writes missing association and end names, default
''' String types, return parameters and "*" multiplicities, and it warns when an end name is already
''' taken; its options can narrow what it writes, and a check run with CHANGE_MODEL set to "True"
''' then finishes the remaining naming across the whole package. Copying inherited methods adds a
''' class's interface operations and its parent's abstract operations once each, with the result
''' written as a "result" return parameter, and it refuses interfaces. Each test builds its own
''' "app" package and inspects the model objects after the run.
''' </summary>
Public Class NamingAndCopyTests

    <Fact>
    Public Sub AutoNamingWritesNamesTypesAndMultiplicitiesAndReportsATakenName()
        Dim f As IUMLFactory = Host.Factory
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(Host.NewModel()), "app")
        Dim order As IUMLClass = Host.Named(f.CreateClass(pack), "Order")
        Dim customer As IUMLClass = Host.Named(f.CreateClass(pack), "Customer")
        ' Customer already holds an attribute named order, which is the name the Customer-side end
        ' of the association would take.
        Host.AddAttribute(customer, "order", "int")
        Dim note As IUMLAttribute = Host.AddAttribute(order, "note", Nothing)
        ' "rate:" gives an untyped parameter, which naming types as String just as it types the
        ' untyped note attribute.
        Dim total As IUMLOperation = Host.AddOperation(order, "total", Nothing, "rate:")
        ' A return parameter with no name and no type is expected to become "ReturnParameter" of
        ' type void.
        Dim ret As IUMLParameter = f.CreateParameter(total)
        ret.DirectionKind = UMLParameterDirectionKind.pdkReturn
        Dim assoc As IUMLAssociation = f.CreateAssociation(pack, order, customer)

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuAutoNaming, pack)

        ' The association name is "as" followed by the names of the classes at both ends, in
        ' order; for example Order then Customer gives asOrderCustomer.
        Assert.Equal("asOrderCustomer", assoc.Name)
        ' End 0 stays unnamed because its name is already taken in Customer, which produces the
        ' single warning; end 1 is named after its class, Customer, with a lower-case first
        ' letter.
        Assert.Null(assoc.GetConnectionAt(0).Name)
        Assert.Equal("customer", assoc.GetConnectionAt(1).Name)
        Assert.Equal("*", assoc.GetConnectionAt(0).Multiplicity)
        Assert.Equal("*", assoc.GetConnectionAt(1).Multiplicity)
        Assert.Equal("String", note.TypeExpression)
        Assert.Equal("String", total.GetParameterAt(0).TypeExpression)
        Assert.Equal("ReturnParameter", ret.Name)
        Assert.Equal("void", ret.TypeExpression)
        Assert.Single(shown)
        Assert.Contains("Warnings (1)" & vbLf & vbCrLf & "@ UMLAssociationEnd in class Customer can't automatically obtain name", shown(0))
        Assert.Equal({"Error: Only Packages, Classes, Interfaces and Association can obtain name automatically."},
                     Host.Run(TorvoRixAddinMenuActionsEnum.mnuAutoNaming, note))
    End Sub

    <Fact>
    Public Sub NamingFollowsItsOptionsAndLeavesASelfAssociationUnnamed()
        Dim f As IUMLFactory = Host.Factory
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(Host.NewModel()), "app")
        Dim person As IUMLClass = Host.Named(f.CreateClass(pack), "Person")
        ' A self-association, where both ends would be named after Person.
        Dim friends As IUMLAssociation = f.CreateAssociation(pack, person, person)
        Dim team As IUMLClass = Host.Named(f.CreateClass(pack), "Team")
        Dim members As IUMLAssociation = f.CreateAssociation(pack, team, person)

        Dim crew As IUMLAssociation = f.CreateAssociation(pack, team, person)

        ' With ASSOC_AUTONAME at "1", only the ends and multiplicities are filled in and the
        ' association keeps no name.
        Host.RunWithOption("ASSOC_AUTONAME", "1", TorvoRixAddinMenuActionsEnum.mnuAutoNaming, members)
        ' With AUTO_MULTIPLICITY off, the association and its ends are named but the multiplicity
        ' stays unset.
        Host.RunWithOption("AUTO_MULTIPLICITY", "False", TorvoRixAddinMenuActionsEnum.mnuAutoNaming, crew)

        Assert.Null(members.Name)
        Assert.Equal("person", members.GetConnectionAt(1).Name)
        Assert.Equal("*", members.GetConnectionAt(1).Multiplicity)
        Assert.Equal("asTeamPerson", crew.Name)
        Assert.Null(crew.GetConnectionAt(1).Multiplicity)

        ' A check on the whole package with CHANGE_MODEL completes what the earlier runs left out:
        ' it names members and friends and sets crew's multiplicity; the unnamed end of the
        ' self-association is then the only finding.
        Dim shown As List(Of String) = Host.RunWithOption("CHANGE_MODEL", "True", TorvoRixAddinMenuActionsEnum.mnuCheck, pack)

        Assert.Equal("asTeamPerson", members.Name)
        Assert.Equal("*", crew.GetConnectionAt(1).Multiplicity)
        Assert.Equal("asPersonPerson", friends.Name)
        Assert.Null(friends.GetConnectionAt(0).Name)
        Assert.Contains("UMLAssociationEnd in class Person can't automatically obtain name", shown.Single())
    End Sub

    <Fact>
    Public Sub CopyInheritedMethodsCopiesInterfaceAndAbstractParentOperationsOnce()
        Dim f As IUMLFactory = Host.Factory
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(Host.NewModel()), "app")
        Dim priced As IUMLInterface = Host.Named(f.CreateInterface(pack), "Priced")
        Host.AddOperation(priced, "price", "double", "currency:String", "rounded:boolean")
        Dim product As IUMLClass = Host.Named(f.CreateClass(pack), "Product")
        ' Only the abstract describe should be copied; the concrete weight is inherited as it is.
        Host.AddOperation(product, "describe", "String").IsAbstract = True
        Host.AddOperation(product, "weight", "double")
        Dim book As IUMLClass = Host.Named(f.CreateClass(pack), "Book")
        f.CreateGeneralization(pack, book, product)
        f.CreateRealization(pack, book, priced)

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuCopyInheritedMethods, book)
        ' The second run must add nothing; an operation count of 2 proves that copying does not
        ' duplicate.
        Host.Run(TorvoRixAddinMenuActionsEnum.mnuCopyInheritedMethods, book)

        Assert.Empty(shown)
        Assert.Equal(2, book.GetOperationCount())
        Dim price As IUMLOperation = book.GetOperationAt(0)
        Assert.Equal("price", price.Name)
        ' The copied price keeps its two inputs and adds its double result as a third parameter
        ' named "result" with return direction.
        Assert.Equal({"currency:String", "rounded:boolean", "result:double"},
                     Enumerable.Range(0, price.GetParameterCount()).Select(Function(i) price.GetParameterAt(i).Name & ":" & price.GetParameterAt(i).TypeExpression))
        Assert.Equal(UMLParameterDirectionKind.pdkReturn, price.GetParameterAt(2).DirectionKind)
        ' Interface operations come first, at index 0, and the abstract parent operation follows.
        Assert.Equal("describe", book.GetOperationAt(1).Name)
        ' Only a class can receive copies, so an interface is refused.
        Assert.Equal({"Error: Only Classes can inherit abstract methods"}, Host.Run(TorvoRixAddinMenuActionsEnum.mnuCopyInheritedMethods, priced))
    End Sub

    <Fact>
    Public Sub CopyingWarnsOfTheSameSignatureWithAnotherReturnType()
        Dim f As IUMLFactory = Host.Factory
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(Host.NewModel()), "app")
        Dim shape As IUMLInterface = Host.Named(f.CreateInterface(pack), "Shape")
        Host.AddOperation(shape, "area", "double", "scale:int")
        Host.AddOperation(shape, "name", "String")
        Dim square As IUMLClass = Host.Named(f.CreateClass(pack), "Square")
        ' Square's area has the same parameter type list as Shape's area but a different return
        ' type, so it is not replaced and a warning is given; name matches fully and is skipped
        ' silently, so the count stays at 2.
        Host.AddOperation(square, "area", "int", "factor:int")
        Host.AddOperation(square, "name", "String")
        f.CreateRealization(pack, square, shape)

        Dim shown As String = Host.Run(TorvoRixAddinMenuActionsEnum.mnuCopyInheritedMethods, square).Single()

        Assert.Equal(2, square.GetOperationCount())
        Assert.Contains("Warnings (1)" & vbLf & vbCrLf & "@ Can't add operation area from Shape . " & vbCrLf & vbCrLf &
                        "There is already operation in Square with same signature and different return type.", shown)
    End Sub

End Class
