Imports System.IO

Public Class SOLoistGenerationTests

    Private Shared Function Generate(ByVal pack As IUMLPackage, ByVal model As IUMLModel, ByVal file As String) As String
        ' Generates the whole package and then reads the file from the subfolder named after it,
        ' so pack.Name has to be set before the call.
        Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateLOISCode, pack)
        Return IO.File.ReadAllText(Path.Combine(Host.CodePath(model), pack.Name, file))
    End Function

    <Fact>
    Public Sub GenerateSOLoistCodeWritesPersistentClassesAndEnumerations()
        Dim f As IUMLFactory = Host.Factory
        Dim model As IUMLModel = Host.NewModel()
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(model), "billing")
        Dim invoice As IUMLClass = Host.Named(f.CreateClass(pack), "Invoice")
        ' An Integer default gives a static constant, "DEFAULT_lines = Integer.valueOf(3)", that
        ' the creating constructor assigns.
        Host.AddAttribute(invoice, "lines", "Integer", "3")
        ' An operation named "constructor" is turned into a public Java constructor that builds a
        ' creation request for CLASSIFIER, calls constructor(lines) and then completeRequest().
        Host.AddOperation(invoice, "constructor", Nothing, "lines:Integer")
        ' An operation named "destructor" with no parameters becomes destroy(), which calls
        ' hDestroy(null).
        Host.AddOperation(invoice, "destructor", Nothing)
        Dim payment As IUMLClass = Host.Named(f.CreateClass(pack), "Payment")
        Dim settles As IUMLAssociation = f.CreateAssociation(pack, invoice, payment)
        Host.Named(settles.GetConnectionAt(0), "invoice").Multiplicity = "1"
        ' A "*" end named payments becomes an association-end-instance field plus a name constant
        ' that joins package, class and end with "::", here "billing::Invoice::payments".
        Host.Named(settles.GetConnectionAt(1), "payments").Multiplicity = "*"
        Dim state As IUMLEnumeration = Host.Named(f.CreateEnumeration(pack), "State")
        Host.Named(f.CreateEnumerationLiteral(state), "OPEN")

        Dim shown As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateLOISCode, pack)

        Assert.Equal({"Code successfully generated into:" & vbCrLf & vbCrLf & Host.CodePath(model)}, shown)
        Dim code As String = IO.File.ReadAllText(Path.Combine(Host.CodePath(model), "billing/Invoice.java"))
        ' With no modelled parent, a persistent class extends ObjectOfClass.
        Assert.Contains("public class Invoice extends ObjectOfClass {", code)
        Assert.Contains("import rs.prinevik.soloist.datamanagers.IAttributeValue;", code)
        Assert.Contains("import rs.prinevik.soloist.datamanagers.ObjectOfClass;", code)
        Assert.Contains("public final IAttributeValue<Integer> lines = new SOLoistAttributeValue<Integer>(PROPERTIES.lines, this);", code)
        Assert.Contains("public static final String FQ_TYPE_NAME = ""billing::Invoice"";", code)
        Assert.Contains("public static final IClass CLASSIFIER = Repository.getRepository().getUMLClass(FQ_TYPE_NAME);", code)
        Assert.Contains("public static final String payments = ""billing::Invoice::payments"";", code)
        Assert.Contains("public static final IProperty lines = Repository.getRepository().getProperty(FQPropertyNames.lines);", code)
        Assert.Contains("private static final Integer DEFAULT_lines = Integer.valueOf(3);", code)
        ' Two protected constructors are expected: one that rebuilds from an object id and one
        ' that takes a creation request and also applies the defaults; the expected text mixes
        ' vbLf and vbCrLf exactly as generated.
        Assert.Contains("protected Invoice(IObjectID objID) {" & vbLf & "        super(objID);", code)
        Assert.Contains("protected Invoice(SOLoistCreateInstanceRequest req) {" & vbLf & "        super(req);" & vbCrLf & "        lines.set(DEFAULT_lines);", code)
        Assert.Contains("public Invoice(Integer lines) {" & vbLf & "        this(new SOLoistCreateInstanceRequest(CLASSIFIER));" & vbCrLf &
                        "        constructor(lines);" & vbCrLf & "        completeRequest();", code)
        Assert.Contains("public void destroy()  throws ActionExecutionFailedException {" & vbLf & "        hDestroy(null);", code)
        Assert.Contains("public final IAssociationEndInstance<Payment> payments = new SOLoistAssociationEndInstance<Payment>(PROPERTIES.payments, this);", code)
        Dim enumeration As String = IO.File.ReadAllText(Path.Combine(Host.CodePath(model), "billing/State.java"))
        ' Each enumeration literal becomes a static final instance, built from the literal's fully
        ' qualified name.
        Assert.Contains("public class State extends SOLoistEnumerationInstance {", enumeration)
        Assert.Contains("public static final String FQ_TYPE_NAME = ""billing::State"";", enumeration)
        Assert.Contains("public final static State OPEN;", enumeration)
        Assert.Contains("OPEN = new State(""billing::State::OPEN"");", enumeration)
    End Sub

    <Fact>
    Public Sub EachKindOfInitialValueIsSetInTheCreatingConstructor()
        Dim f As IUMLFactory = Host.Factory
        Dim model As IUMLModel = Host.NewModel()
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(model), "kinds")
        Dim color As IUMLEnumeration = Host.Named(f.CreateEnumeration(pack), "Color")
        Host.Named(f.CreateEnumerationLiteral(color), "RED")
        Dim item As IUMLClass = Host.Named(f.CreateClass(pack), "Item")
        ' Each initial value kind is written differently: Boolean "true" is set directly as
        ' Boolean.TRUE, and Integer, Real and Text get DEFAULT_ constants made with valueOf, new
        ' Real and a quoted Text.fromString respectively.
        Host.AddAttribute(item, "active", "Boolean", "true")
        ' The default is given in lower case as "red" but is expected as the literal Color.RED.
        Host.AddAttribute(item, "color", Nothing, "red").Type_ = color
        Host.AddAttribute(item, "count", "Integer", "5")
        Host.AddAttribute(item, "weight", "Real", "2.5")
        Host.AddAttribute(item, "label", "Text", "abc")
        Host.AddAttribute(item, "later", "Text", "//fill in")

        Dim code As String = Generate(pack, model, "Item.java")

        Assert.Contains("active.set(Boolean.TRUE);", code)
        Assert.Contains("color.set(Color.RED);", code)
        Assert.Contains("private static final Integer DEFAULT_count = Integer.valueOf(5);", code)
        Assert.Contains("private static final Real DEFAULT_weight = new Real(2.5);", code)
        Assert.Contains("private static final Text DEFAULT_label = Text.fromString(""abc"");", code)
        Assert.Contains("count.set(DEFAULT_count);", code)
        Assert.Contains("//TODO: fill in;", code)
    End Sub

    <Fact>
    Public Sub AnEndTowardsATransitoryClassIsPlainJava()
        Dim f As IUMLFactory = Host.Factory
        Dim model As IUMLModel = Host.NewModel()
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(model), "web")
        Dim user As IUMLClass = Host.Named(f.CreateClass(pack), "User")
        Dim session As IUMLClass = Host.Named(f.CreateClass(pack), "Session")
        ' Marking Session as TRANSITORY makes ends towards it plain Java: User gets an ordinary
        ' List field with ArrayList and no property constants, and Session gets a plain "User
        ' user" field.
        session.SetTaggedValueAsString("TorvoRix", "ClassTagSet", "Persistence", "TRANSITORY")
        Dim assoc As IUMLAssociation = f.CreateAssociation(pack, user, session)
        Host.Named(assoc.GetConnectionAt(0), "user").Multiplicity = "1"
        Host.Named(assoc.GetConnectionAt(1), "sessions").Multiplicity = "*"

        Dim code As String = Generate(pack, model, "User.java")

        Assert.Contains("public List<Session> sessions = new ArrayList<Session>();", code)
        Assert.DoesNotContain("PROPERTIES.sessions", code)
        Assert.DoesNotContain("FQPropertyNames.sessions", code)
        Assert.Contains("public User user;", IO.File.ReadAllText(Path.Combine(Host.CodePath(model), "web/Session.java")))
    End Sub

    <Fact>
    Public Sub AClassWithoutModelledConstructorGetsTheDefaultOneOrThoseItsParentModels()
        Dim f As IUMLFactory = Host.Factory
        Dim model As IUMLModel = Host.NewModel()
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(model), "ctor")
        Dim plain As IUMLClass = Host.Named(f.CreateClass(pack), "Plain")
        Dim parent As IUMLClass = Host.Named(f.CreateClass(pack), "Parent")
        Host.AddOperation(parent, "constructor", Nothing, "size:Integer")
        Dim child As IUMLClass = Host.Named(f.CreateClass(pack), "Child")
        ' Plain has no constructor operation and gets a public no-argument constructor that calls
        ' constructor(); Child models none either and gets Parent's (Integer size) constructor
        ' instead, with no no-argument one.
        f.CreateGeneralization(pack, child, parent)

        Host.Run(TorvoRixAddinMenuActionsEnum.mnuGenerateLOISCode, pack)

        Dim code As String = IO.File.ReadAllText(Path.Combine(Host.CodePath(model), "ctor/Plain.java"))
        Assert.Contains("public Plain() {" & vbLf & "        this(new SOLoistCreateInstanceRequest(CLASSIFIER));" & vbCrLf & "        constructor();", code)
        Dim childCode As String = IO.File.ReadAllText(Path.Combine(Host.CodePath(model), "ctor/Child.java"))
        Assert.Contains("public class Child extends Parent {", childCode)
        Assert.Contains("public Child(Integer size) {" & vbLf & "        this(new SOLoistCreateInstanceRequest(CLASSIFIER));" & vbCrLf & "        constructor(size);", childCode)
        Assert.DoesNotContain("public Child() {", childCode)
    End Sub

    <Fact>
    Public Sub ADestructorWithParametersPassesTheirClassesAndValues()
        Dim f As IUMLFactory = Host.Factory
        Dim model As IUMLModel = Host.NewModel()
        Dim pack As IUMLPackage = Host.Named(f.CreatePackage(model), "dtor")
        Dim item As IUMLClass = Host.Named(f.CreateClass(pack), "Item")
        ' Destructor parameters become destroy parameters, passed to hDestroy as an array of their
        ' classes followed by their values.
        Host.AddOperation(item, "destructor", Nothing, "reason:Text", "code:Integer")

        Dim code As String = Generate(pack, model, "Item.java")

        Assert.Contains("public void destroy(Text reason, Integer code)  throws ActionExecutionFailedException {" & vbLf &
                        "        hDestroy(new Class<?>[] {Text.class,Integer.class}, reason,code);", code)
    End Sub

End Class
