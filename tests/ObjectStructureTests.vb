Imports System.IO

Public Class ObjectStructureTests

    ''' <summary>
    ''' Every object-generation run shows this prompt first, including runs that then fail on the
    ''' selection or the path.
    ''' </summary>
    Private Const Confirm As String = "Do you really want to generate object structure code?"

    ''' <summary>
    ''' Package store, generated into the model's code generation path: Cart and Item with an
    ''' association, an enumeration-typed slot and an association to the enumeration, objects cart1
    ''' and item1 linked along it.
    ''' </summary>
    Private Class Store
        ''' <summary>
        ''' Each Store builds its own model, so tests never share objects; the fields are read-only
        ''' and are set once in the constructor.
        ''' </summary>
        Public ReadOnly Model As IUMLModel = Host.NewModel()
        Public ReadOnly Pack As IUMLPackage
        Public ReadOnly Cart, Item As IUMLClass
        Public ReadOnly Cart1, Item1 As IUMLObject
        Public ReadOnly Total As IUMLAttribute

        Public Sub New()
            Dim f As IUMLFactory = Host.Factory
            Pack = Host.Named(f.CreatePackage(Model), "store")
            ' Object generation reads its output directory from the package's Implementation
            ' tagged value, and here that points at the model's code path with a trailing
            ' separator.
            Pack.SetTaggedValueAsString("UMLStandard", "Default", "Implementation", Host.CodePath(Model) & Path.DirectorySeparatorChar)
            ' Total is typed by the Real data type, not by a Java primitive, so its slot value
            ' 12.5 is expected as "new Real(12.5)".
            Dim real As IUMLClassifier = Host.Named(f.CreateDataType(Pack), "Real")
            Dim state As IUMLEnumeration = Host.Named(f.CreateEnumeration(Pack), "CartState")
            Host.Named(f.CreateEnumerationLiteral(state), "OPEN")
            Cart = Host.Named(f.CreateClass(Pack), "Cart")
            Total = Host.AddAttribute(Cart, "total", Nothing)
            ' These attributes are typed by setting the classifier object in Type_ rather than a
            ' type string.
            Total.Type_ = real
            Dim cartState As IUMLAttribute = Host.AddAttribute(Cart, "state", Nothing)
            cartState.Type_ = state
            Item = Host.Named(f.CreateClass(Pack), "Item")
            Dim holds As IUMLAssociation = f.CreateAssociation(Pack, Cart, Item)
            Host.Named(holds.GetConnectionAt(0), "cart").Multiplicity = "1"
            Host.Named(holds.GetConnectionAt(1), "items").Multiplicity = "*"
            f.CreateAssociation(Pack, Cart, state)
            ' Generated variable names join the package name and the object name, so cart1 becomes
            ' store_cart1.
            Cart1 = Host.Named(f.CreateObject(Pack, Cart), "cart1")
            f.CreateAttributeLink(Cart1, Total).ValueExpression = "12.5"
            ' The slot value names a literal, "OPEN", which is written qualified by the
            ' enumeration's name as CartState.OPEN.
            f.CreateAttributeLink(Cart1, cartState).ValueExpression = "OPEN"
            Item1 = Host.Named(f.CreateObject(Pack, Item), "item1")
            ' In the generated createLink call, each object supplies the field named by the
            ' opposite end of holds: store_cart1.items and store_item1.cart.
            f.CreateLink(Pack, Cart1, Item1)
        End Sub

        Public Function Code() As String
            ' The output file is named after the package followed by "Initializer.java" and sits
            ' directly in the code path.
            Return IO.File.ReadAllText(Path.Combine(Host.CodePath(Model), "storeInitializer.java"))
        End Function
    End Class

    <Fact>
    Public Sub GenerateObjectsWritesAnInitializerThatCreatesTheObjectsSlotsAndLinks()
        Dim store As New Store

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjects, store.Pack)

        ' The prompt followed by a single success message is the whole expected output.
        Assert.Equal({Confirm, "Object structure code generated!"}, shown)
        Dim code As String = store.Code()
        ' The package line is the fixed "mypackage", not the model package.
        Assert.Contains("package mypackage;", code)
        Assert.Contains("import store.Cart;", code)
        Assert.Contains("import store.CartState;", code)
        Assert.Contains("public class storeInitializer {", code)
        Assert.Contains("public void init() throws ActionExecutionFailedException", code)
        Assert.Contains("Cart store_cart1 = new Cart();", code)
        Assert.Contains("store_cart1.total.set(new Real(12.5));", code)
        Assert.Contains("store_cart1.state.set(CartState.OPEN);", code)
        Assert.Contains("Item store_item1 = new Item();", code)
        Assert.Contains("Action.createLink(store_cart1.items, store_item1.cart);", code)
        Assert.Contains("public static void main(String... args)", code)
        Assert.Contains("new storeInitializer().init();", code)
    End Sub

    <Fact>
    Public Sub GenerateObjectsWritesNothingWhenNotConfirmedAndRefusesAClassOrAPackageWithoutPath()
        Dim store As New Store

        ' Answering No stops the run after the prompt, and no file is written.
        Assert.Equal({Confirm}, Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjects, store.Pack, DialogResult.No))
        Assert.False(IO.File.Exists(Path.Combine(Host.CodePath(store.Model), "storeInitializer.java")))

        ' A class selection is refused, but only after the prompt has been shown.
        Assert.Equal({Confirm, "Error: Only Packages can be generated!"}, Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjects, store.Cart))

        ' Once the Implementation path is cleared, the package selection is refused as well.
        store.Pack.SetTaggedValueAsString("UMLStandard", "Default", "Implementation", "")
        Assert.Equal({Confirm, "ERROR: Code generation path for the package must be specified!"},
                     Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjects, store.Pack))
    End Sub

    <Fact>
    Public Sub ASlotWithoutValueOrAnObjectWithoutClassifierStopsTheGeneration()
        Dim store As New Store
        ' A slot for total is added to item1 with no ValueExpression, and generation stops with a
        ' message naming the object and its package.
        Dim slot As IUMLAttributeLink = Host.Factory.CreateAttributeLink(store.Item1, store.Total)

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjects, store.Pack)

        Assert.Equal({Confirm, "There is no Value seting for attribute  of object: item1 in package:  ::store"}, shown)

        slot.ValueExpression = "1"
        ' Once the slot has a value, removing item1's classifier becomes the next thing that stops
        ' generation.
        store.Item1.Classifier = Nothing
        shown = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjects, store.Pack)

        Assert.Equal({Confirm, "There is no classifier seting for object: ::storeitem1"}, shown)
    End Sub

    <Fact>
    Public Sub ALinkWhoseAssociationEndIsNotUniqueIsOnlyWarnedOf()
        Dim store As New Store
        ' A second Cart–Item association means the cart1–item1 link no longer matches a single
        ' association.
        Dim spare As IUMLAssociation = Host.Factory.CreateAssociation(store.Pack, store.Cart, store.Item)
        Host.Named(spare.GetConnectionAt(0), "spareCart").Multiplicity = "0..1"
        Host.Named(spare.GetConnectionAt(1), "spares").Multiplicity = "*"

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjects, store.Pack)

        ' The ambiguous link is only warned of, in the third message, and generation still goes
        ' ahead but leaves out every createLink call.
        Assert.Equal(3, shown.Count)
        Assert.Contains("Warnings (1)" & vbLf & vbCrLf & "@ WARNING: Relation between cart1 and item1 is not unique", shown(2))
        Assert.DoesNotContain("Action.createLink", store.Code())
    End Sub

    <Fact>
    Public Sub GenerateObjectsSpecificAddsNestedObjectsSignalsAndReturnsTheReturnObject()
        Dim store As New Store
        Dim f As IUMLFactory = Host.Factory
        ' The "return" stereotype marks the object that init() hands back, so init returns Cart
        ' and ends with "return store_cart1".
        store.Cart1.StereotypeName = "return"
        ' item2 is owned by cart1 rather than by the package, which makes it a nested object.
        Dim item2 As IUMLObject = Host.Named(f.CreateObject(store.Cart1, store.Item), "item2")
        ' A link owned by cart1 to its nested item2 is written with the fields children and parent
        ' rather than with association end names.
        f.CreateLink(store.Cart1, store.Cart1, item2)
        ' Dependency names are split at "/" into createSignal arguments after the source and
        ' target objects; three parts fill every slot, while "ping/pong" has only two and passes
        ' null as the third.
        Host.Named(f.CreateDependency(store.Pack, store.Item1, store.Cart1), "added/refresh/count")
        Host.Named(f.CreateDependency(store.Pack, store.Cart1, store.Item1), "ping/pong")

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjectsSpecific, store.Pack)

        Assert.Equal({Confirm, "Object strucutre code generated!"}, shown)
        Dim code As String = store.Code()
        Assert.Contains("public Cart init() throws ActionExecutionFailedException", code)
        Assert.Contains("Item store_item2 = new Item();", code)
        Assert.Contains("Action.createLink(store_cart1.children,store_item2.parent);", code)
        Assert.Contains("GUIUtilities.createSignal(store_item1,store_cart1,""added"",""refresh"",""count"");", code)
        Assert.Contains("GUIUtilities.createSignal(store_cart1,store_item1,""ping"",""pong"", null);", code)
        Assert.Contains("return store_cart1;", code)
        Assert.Contains("new storeInitializer().init();", code)

        ' A second object stereotyped "return" makes the specific generation fail with an error
        ' after the prompt.
        Host.Named(f.CreateObject(store.Pack, store.Item), "item3").StereotypeName = "return"
        Assert.Equal({Confirm, "ERROR: Only one object in the package may have stereotype <<return>>!"},
                     Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateObjectsSpecific, store.Pack))
    End Sub

End Class
