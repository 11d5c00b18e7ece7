Imports System.IO

Public Class JavaGenerationTests

    ''' <summary>
    ''' Resolves file against the model's code generation directory, so a name such as
    ''' "shop/Order.java" reaches into the package subfolder; if the file was not written,
    ''' ReadAllText throws and the calling test fails there.
    ''' </summary>
    Private Shared Function Read(ByVal model As IUMLModel, ByVal file As String) As String
        Return IO.File.ReadAllText(Path.Combine(Host.CodePath(model), file))
    End Function

    ''' <summary>Packages shop and crm: classes, an interface, an enumeration, associations across them and to the enumeration.</summary>
    Private Shared Function ShopModel() As IUMLModel
        Dim f As IUMLFactory = Host.Factory
        Dim model As IUMLModel = Host.NewModel()
        ' Both packages sit directly under the model, so each becomes a top-level Java package and
        ' a folder of its own under the code path, which is why files are read as "shop/..." and
        ' "crm/...".
        Dim shop As IUMLPackage = Host.Named(f.CreatePackage(model), "shop")
        Dim crm As IUMLPackage = Host.Named(f.CreatePackage(model), "crm")
        Dim priced As IUMLInterface = Host.Named(f.CreateInterface(shop), "Priced")
        Host.AddOperation(priced, "price", "double")
        Dim product As IUMLClass = Host.Named(f.CreateClass(shop), "Product")
        product.IsAbstract = True
        ' Parameters are passed as "name:type" strings, so "verbose:boolean" comes out as
        ' "describe(boolean verbose)"; marking the operation abstract is what makes Product.java
        ' declare it abstract, while Order redeclares it concretely below.
        Host.AddOperation(product, "describe", "String", "verbose:boolean").IsAbstract = True
        Dim order As IUMLClass = Host.Named(f.CreateClass(shop), "Order")
        Host.AddAttribute(order, "count", "int", "1")
        ' The "[*]" multiplicity turns the attribute into a collection, expected as "List<String>
        ' notes" together with the java.util.List import.
        Host.AddAttribute(order, "notes", "String[*]")
        ' The attribute has no type at all; the generator falls back to a default type, which a
        ' later test expects to be String.
        Host.AddAttribute(order, "nickname", Nothing)
        ' The type names the enumeration created further down, and the default "Status.NEW" is
        ' expected to be copied verbatim as the Java field initializer.
        Host.AddAttribute(order, "status", "Status", "Status.NEW")
        Host.AddOperation(order, "price", "double")
        Host.AddOperation(order, "describe", "String", "verbose:boolean")
        ' The generalization and realization together produce the header "class Order extends
        ' Product implements Priced".
        f.CreateGeneralization(shop, order, product)
        f.CreateRealization(shop, order, priced)
        Dim status As IUMLEnumeration = Host.Named(f.CreateEnumeration(shop), "Status")
        Host.Named(f.CreateEnumerationLiteral(status), "NEW")
        f.CreateAssociation(shop, order, status)
        Dim customer As IUMLClass = Host.Named(f.CreateClass(crm), "Customer")
        Host.AddAttribute(customer, "name", "String").Multiplicity = "0..1"
        ' This association crosses from shop to crm, so each end's class has to import the other:
        ' Order.java needs "import crm.Customer" and Customer.java needs "import shop.Order".
        Dim placed As IUMLAssociation = Host.Named(f.CreateAssociation(shop, order, customer), "placed")
        ' Connection 0 sits at Order and connection 1 at Customer; each end's name becomes a field
        ' in the class at the opposite end, so Customer gets "List<Order> orders = new
        ' ArrayList<Order>()" from the "*" end and Order gets a single "Customer customer" from
        ' the "1" end.
        Host.Named(placed.GetConnectionAt(0), "orders").Multiplicity = "*"
        Host.Named(placed.GetConnectionAt(1), "customer").Multiplicity = "1"
        Return model
    End Function

    <Fact>
    Public Sub GenerateJavaWritesAJavaFilePerClassifierThatCompiles()
        Dim model As IUMLModel = ShopModel()

        ' Runs whole-model generation and collects every message it would show, in order.
        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, model)

        ' A single success message carrying the output directory is expected; any check finding or
        ' error message would make the list differ.
        Assert.Equal({"Code successfully generated into:" & vbCrLf & vbCrLf & Host.CodePath(model)}, shown)
        Dim order As String = Read(model, "shop/Order.java")
        Assert.Contains("package shop;", order)
        Assert.Contains("import crm.Customer;", order)
        Assert.Contains("public class Order extends Product implements Priced {", order)
        Assert.Contains("public int count = 1;", order)
        Assert.Contains("public List<String> notes;", order)
        Assert.Contains("import java.util.List;", order)
        Assert.Contains("public double price()", order)
        Assert.Contains("public Customer customer;", order)
        Assert.Contains("public abstract String describe(boolean verbose)", Read(model, "shop/Product.java"))
        Assert.Contains("public abstract double price()", Read(model, "shop/Priced.java"))
        Assert.Contains("NEW,", Read(model, "shop/Status.java"))
        Dim customer As String = Read(model, "crm/Customer.java")
        Assert.Contains("import shop.Order;", customer)
        Assert.Contains("public String name;", customer)
        Assert.Contains("public List<Order> orders = new ArrayList<Order>();", customer)
        ' Every generated .java file, at any depth, is compiled in one javac call, so the imports
        ' between shop and crm have to resolve against each other.
        Dim sources As String() = Directory.GetFiles(Host.CodePath(model), "*.java", SearchOption.AllDirectories)
        ' javac is started by name with UseShellExecute off, so it has to be found on the PATH;
        ' "-d classes" writes the class files under the code path, which is the working directory.
        Dim javac As Process = Process.Start(New ProcessStartInfo("javac", "-d classes " & String.Join(" ", sources)) With {
            .WorkingDirectory = Host.CodePath(model), .UseShellExecute = False, .RedirectStandardError = True})
        ' Standard error is read to the end before WaitForExit, because waiting first can block
        ' for good once the compiler fills the redirected pipe.
        Dim errors As String = javac.StandardError.ReadToEnd()
        javac.WaitForExit()
        ' A non-zero exit code fails the test and shows the compiler's messages as the reason.
        Assert.True(javac.ExitCode = 0, errors)
    End Sub

    <Fact>
    Public Sub CheckAndGenerateJavaWritesNothingWhenTheCheckFindsAnError()
        ' The fresh model has no classifier named Dollars, so that type is neither a Java type nor
        ' a modelled class and the check reports it.
        Dim model As IUMLModel = Host.NewModel()
        Dim claz As IUMLClass = Host.Named(Host.Factory.CreateClass(Host.Named(Host.Factory.CreatePackage(model), "app")), "Invoice")
        Dim total As IUMLAttribute = Host.AddAttribute(claz, "total", "Dollars")

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuCheckAndGenerateJava, model)

        Assert.Single(shown)
        Assert.Contains("Errors (1)", shown(0))
        Assert.Contains("The attribute ::Model::app::Invoice::total must contain Java type or enumeration or class name", shown(0))
        ' A single check error is enough to stop generation: no .java file may exist anywhere
        ' under the code path.
        Assert.Empty(Directory.GetFiles(Host.CodePath(model), "*.java", SearchOption.AllDirectories))

        ' Once the type is corrected, the same action yields two messages in order, the check
        ' result and then the generation result, and the field appears as "double total".
        total.TypeExpression = "double"
        shown = Host.Run(TorvoRixAddinMenuActionsEnum.mnuCheckAndGenerateJava, model)

        Assert.Equal({"Checking passed successfully", "Code successfully generated into:" & vbCrLf & vbCrLf & Host.CodePath(model)}, shown)
        Assert.Contains("public double total;", Read(model, "app/Invoice.java"))
    End Sub

    <Fact>
    Public Sub GenerateJavaOnAClassWritesThatClassAloneAndRefusesOtherSelections()
        Dim model As IUMLModel = ShopModel()
        ' The class is created directly in the model rather than in a package, so its file lands
        ' at the root of the code path as Account.java.
        Dim customer As IUMLClass = Host.Named(Host.Factory.CreateClass(model), "Account")
        Dim attr As IUMLAttribute = Host.AddAttribute(customer, "id", "long")

        Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, customer)

        ' Comparing against a one-element array proves that generating from a class selection
        ' wrote only that class and none of the shop or crm classifiers.
        Assert.Equal({Path.Combine(Host.CodePath(model), "Account.java")}, Directory.GetFiles(Host.CodePath(model), "*.java", SearchOption.AllDirectories))
        ' An attribute is not a generatable selection, so the run answers with this error message
        ' alone.
        Assert.Equal({"Error: Only Model, Packages, Classes, Interfaces and Enumerations can be generated"},
                     Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, attr))
    End Sub

    <Fact>
    Public Sub GenerateJavaNeedsTheTorvoRixProfileAndTheModelsCodeGenerationPath()
        Dim model As IUMLModel = Host.NewModel()
        ' With the code generation path cleared, generation stops after its first message, which
        ' asks for an output directory.
        model.SetTaggedValueAsString("TorvoRix", "DomainTagSet", "CodeGenerationPath", "")
        Host.Named(Host.Factory.CreateClass(model), "Lonely")

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, model)

        Assert.Single(shown)
        Assert.StartsWith("You must specify output directory", shown(0))

        ' Unlike the other tests, this model is made by the factory alone, and the error expected
        ' from it reports that the CodeGenerationPath tagged value is not there and how to import
        ' the profile.
        Dim withoutProfile As IUMLModel = Host.Factory.CreateModel("Plain")
        Assert.Equal({"Error: Tagged value [CodeGenerationPath] not found" & vbCrLf & "Import TorvoRix profile (Ctrl-F8)"},
                     Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, withoutProfile))
    End Sub

    <Fact>
    Public Sub AFieldWithoutTypeGetsTheDefaultTypeAndClassifiersOfTheSamePackageAreNotImported()
        Dim model As IUMLModel = ShopModel()

        Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, model)

        Dim order As String = Read(model, "shop/Order.java")
        Assert.Contains("public String nickname;", order)
        Assert.Contains("public Status status = Status.NEW;", order)
        ' Order uses Product, Priced and Status, all from its own package, yet no "import shop."
        ' line may appear, while the cross-package Customer is still imported.
        Assert.DoesNotContain("import shop.", order)
    End Sub

    <Fact>
    Public Sub AManyEndIsASetWhenUniqueAndItsClassFollowsOrderingAndTheCollectionName()
        Dim f As IUMLFactory = Host.Factory
        Dim model As IUMLModel = Host.NewModel()
        Dim library As IUMLPackage = Host.Named(f.CreatePackage(model), "lib")
        Dim shelf As IUMLClass = Host.Named(f.CreateClass(library), "Shelf")
        Dim volume As IUMLClass = Host.Named(f.CreateClass(library), "Volume")
        ' Four associations from Shelf to Volume, one per end name, each differing in one setting:
        ' tags is unique, ranked is unique and ordered, pile has the collection name Vector, and
        ' stack is ordered only.
        For Each endName As String In {"tags", "ranked", "pile", "stack"}
            Dim assoc As IUMLAssociation = f.CreateAssociation(library, shelf, volume)
            ' Only the Volume end is named, navigable and many-valued, so the fields checked are
            ' the ones Shelf holds for Volume.
            assoc.GetConnectionAt(0).IsNavigable = False
            Host.Named(assoc.GetConnectionAt(1), endName).Multiplicity = "0..*"
            ' Uniqueness is a tagged value on the association rather than on the end, keyed to end
            ' 2, which is connection 1.
            If endName = "tags" OrElse endName = "ranked" Then assoc.SetTaggedValueAsString("TorvoRix", "AssociationTagSet", "End2Unique", "True")
            If endName = "ranked" OrElse endName = "stack" Then assoc.GetConnectionAt(1).Ordering = UMLOrderingKind.okOrdered
            If endName = "pile" Then assoc.SetTaggedValueAsString("TorvoRix", "AssociationTagSet", "End2CollectionName", "Vector")
        Next

        Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, model)

        Dim shelfCode As String = Read(model, "lib/Shelf.java")
        ' The expected mapping: unique and unordered gives Set with HashSet, unique and ordered
        ' gives Set with LinkedHashSet, a collection name keeps the List type but instantiates
        ' that class, and ordered but not unique stays List with ArrayList.
        Assert.Contains("public Set<Volume> tags = new HashSet<Volume>();", shelfCode)
        Assert.Contains("public Set<Volume> ranked = new LinkedHashSet<Volume>();", shelfCode)
        Assert.Contains("public List<Volume> pile = new Vector<Volume>();", shelfCode)
        Assert.Contains("public List<Volume> stack = new ArrayList<Volume>();", shelfCode)
        Assert.Contains("import java.util.LinkedHashSet;", shelfCode)
        Assert.Contains("import java.util.Set;", shelfCode)
    End Sub

    <Fact>
    Public Sub HandWrittenCodeSurvivesRegenerationAndGoesToThePreservedLogWhenItsOperationIsGone()
        Dim model As IUMLModel = Host.NewModel()
        Dim claz As IUMLClass = Host.Named(Host.Factory.CreateClass(Host.Named(Host.Factory.CreatePackage(model), "calc")), "Adder")
        Dim add As IUMLOperation = Host.AddOperation(claz, "add", "int", "a:int", "b:int")
        ' The first generation writes a stub body that has to contain the exact
        ' eight-space-indented placeholder line; otherwise Replace changes nothing and the
        ' preservation asserts fail.
        Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, model)
        Dim file As String = Path.Combine(Host.CodePath(model), "calc/Adder.java")
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("        // TODO: implement this", "        return a + b; // by hand"))

        ' Regenerating while the operation still exists must keep the hand-written body in place.
        Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, model)

        Assert.Contains("return a + b; // by hand", IO.File.ReadAllText(file))

        ' DeleteModel is reached through the concrete UMLFactory, so the cast throws if
        ' Host.Factory is of another type.
        CType(Host.Factory, UMLFactory).DeleteModel(add)
        ' With the operation gone, the next generation moves its hand-written body out of
        ' Adder.java and appends it to preserved.log in the code path, and it names that log in a
        ' message.
        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateJava, model)

        Dim log As String = Path.Combine(Host.CodePath(model), "preserved.log")
        Assert.Contains("Preserve sections of deleted objects added to: " & log, shown)
        Assert.DoesNotContain("by hand", IO.File.ReadAllText(file))
        Assert.Contains("return a + b; // by hand", IO.File.ReadAllText(log))
    End Sub

End Class
