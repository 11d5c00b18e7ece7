''' <summary>
''' Runs the model check action on small packages, each built fresh inside its test, and asserts on
''' the single report text the check returns. That report groups findings under "Errors (n)" and
''' "Warnings (n)" headers, starts each finding with "@ ", and names elements by "::"-separated
''' paths that begin at ::Model. The tests show how the NAME_EMPTY option moves one finding between
''' errors, warnings and silence, that a class may be checked but an attribute may not, and which
''' modelling and Java-specific mistakes are reported. Because the assertions use Contains, extra
''' findings in a report do not fail them.
''' </summary>
Public Class ModelCheckTests

    ''' <summary>
    ''' Every test names its package "app", so the expected element paths read ::Model::app::....
    ''' </summary>
    Private Shared Function AppPackage(ByVal model As IUMLModel) As IUMLPackage
        Return Host.Named(Host.Factory.CreatePackage(model), "app")
    End Function

    <Fact>
    Public Sub CheckListsAFindingAsAnErrorOrAWarningOrNotAtAllAsItsOptionSays()
        Dim pack As IUMLPackage = AppPackage(Host.NewModel())
        ' The class is left without a name, which is the only thing wrong in this package.
        Host.Factory.CreateClass(pack)
        Const finding As String = "UMLClass in ::Model::app:: must have name"

        Dim asError As List(Of String) = Host.Run(TorvoRixAddinMenuActionsEnum.mnuCheck, pack)
        ' The same model is checked three times, once with no option and once each with NAME_EMPTY
        ' at "1" and "2", so only the severity setting differs between the runs.
        Dim asWarning As List(Of String) = Host.RunWithOption("NAME_EMPTY", "1", TorvoRixAddinMenuActionsEnum.mnuCheck, pack)
        Dim ignored As List(Of String) = Host.RunWithOption("NAME_EMPTY", "2", TorvoRixAddinMenuActionsEnum.mnuCheck, pack)

        Assert.Single(asError)
        ' The header is followed by vbLf and then vbCrLf before the finding, and the expected text
        ' has to keep that mix of line endings to match.
        Assert.Contains("Errors (1)" & vbLf & vbCrLf & "@ " & finding, asError(0))
        Assert.Contains("Warnings (0)", asError(0))
        Assert.Single(asWarning)
        Assert.Contains("Errors (0)", asWarning(0))
        Assert.Contains("Warnings (1)" & vbLf & vbCrLf & "@ " & finding, asWarning(0))
        ' With the finding ignored, the run reports plain success instead of an empty report.
        Assert.Equal({"Checking passed successfully"}, ignored)
    End Sub

    <Fact>
    Public Sub CheckPassesACleanModelAndRefusesAnAttribute()
        Dim pack As IUMLPackage = AppPackage(Host.NewModel())
        Dim claz As IUMLClass = Host.Named(Host.Factory.CreateClass(pack), "Order")
        ' The default "0.5" is a valid double, so the class has nothing to report.
        Dim attr As IUMLAttribute = Host.AddAttribute(claz, "total", "double", "0.5")

        Assert.Equal({"Checking passed successfully"}, Host.Run(TorvoRixAddinMenuActionsEnum.mnuCheck, claz))
        ' An attribute selection is refused with a message instead of a report.
        Assert.Equal({"Only Packages, Classes, Interfaces and Enumerations can be checked"}, Host.Run(TorvoRixAddinMenuActionsEnum.mnuCheck, attr))
    End Sub

    <Fact>
    Public Sub TheModelChecksReportModellingMistakes()
        Dim f As IUMLFactory = Host.Factory
        Dim pack As IUMLPackage = AppPackage(Host.NewModel())
        Dim a As IUMLClass = Host.Named(f.CreateClass(pack), "A")
        Dim b As IUMLClass = Host.Named(f.CreateClass(pack), "B")
        Dim c As IUMLClass = Host.Named(f.CreateClass(pack), "C")
        ' C gets two parent classes, which Java cannot express.
        f.CreateGeneralization(pack, c, a)
        f.CreateGeneralization(pack, c, b)
        Host.AddAttribute(c, "size", "int")
        ' A second attribute with the same name counts as a duplicate even though its type
        ' differs.
        Host.AddAttribute(c, "size", "long")
        ' "Strng" is neither a Java type nor a modelled classifier.
        Host.AddAttribute(c, "label", "Strng")
        ' An operation named after its class is taken as a constructor, so giving it the return
        ' type int is reported.
        Host.AddOperation(c, "C", "int")
        ' "x:" yields a parameter with no type; adding a second return parameter, "again", next to
        ' the int result gives the multiple-return finding.
        Dim twice As IUMLOperation = Host.AddOperation(c, "twice", "int", "x:")
        Host.Named(f.CreateParameter(twice), "again").DirectionKind = UMLParameterDirectionKind.pdkReturn
        ' The two fit operations are built in different ways but both end up as (a:int, b:String),
        ' so they share a signature and are reported as duplicates.
        Host.Named(f.CreateParameter(Host.AddOperation(c, "fit", "int", "a:int")), "b").TypeExpression = "String"
        Dim refit As IUMLOperation = Host.AddOperation(c, "fit", "int")
        Host.Named(f.CreateParameter(refit), "a").TypeExpression = "int"
        Host.Named(f.CreateParameter(refit), "b").TypeExpression = "String"
        Dim assoc As IUMLAssociation = Host.Named(f.CreateAssociation(pack, a, b), "ab")
        ' The findings about an end name the class at the opposite end: the improper "7" on end a
        ' is reported in class B, and end b, which has no multiplicity, is reported in class A.
        Host.Named(assoc.GetConnectionAt(0), "a").Multiplicity = "7"
        Host.Named(assoc.GetConnectionAt(1), "b")

        ' Single requires the check to return exactly one message, holding all of the findings.
        Dim shown As String = Host.Run(TorvoRixAddinMenuActionsEnum.mnuCheck, pack).Single()

        Assert.Contains("Multiple parents not supported in Java (class ::Model::app::C)", shown)
        Assert.Contains("Duplicate name (::Model::app::C::size and ::Model::app::C::size)", shown)
        Assert.Contains("The attribute ::Model::app::C::label must contain Java type or enumeration or class name", shown)
        Assert.Contains("Constructor ::Model::app::C::C can not contain return parameter", shown)
        Assert.Contains("Multiple return parameters in ::Model::app::C::twice", shown)
        Assert.Contains("Duplicate UMLOperation: ::Model::app::C::fit", shown)
        Assert.Contains("Parameter ::Model::app::C::twice::x  must have associated type", shown)
        Assert.Contains("Improper multiplicity in a in class ::Model::app::B", shown)
        Assert.Contains("Multiplicity not set in UMLAssociationEnd: b in class ::Model::app::A", shown)
    End Sub

    <Fact>
    Public Sub TheJavaChecksReportWhatJavaCannotSay()
        Dim f As IUMLFactory = Host.Factory
        Dim pack As IUMLPackage = AppPackage(Host.NewModel())
        Dim shape As IUMLClass = Host.Named(f.CreateClass(pack), "Shape")
        Host.AddAttribute(shape, "side length", "int")
        ' A space and a comma each make the name an invalid Java identifier.
        Host.AddAttribute(shape, "x,y", "int")
        Host.AddAttribute(shape, "corners", "int", "four")
        Host.AddAttribute(shape, "title", "String", """square""")
        ' The check also edits the model, rewriting "FALSE" to "false" in the attribute itself,
        ' which is asserted instead of a finding.
        Dim closed As IUMLAttribute = Host.AddAttribute(shape, "closed", "boolean", "FALSE")
        ' 3000000000 is beyond the int maximum of 2147483647, so it is reported as "not int" in
        ' the same way as "four".
        Host.AddAttribute(shape, "sides", "int", "3000000000")
        Dim area As IUMLOperation = Host.AddOperation(shape, "area", "double")
        area.IsAbstract = True
        ' Skeleton scope makes the operation static; together with abstract in a non-abstract
        ' class this gives two separate findings.
        area.OwnerScope = UMLScopeKind.skClassifier
        Dim drawable As IUMLInterface = Host.Named(f.CreateInterface(pack), "Drawable")
        ' Drawable and Shape are related in both directions, and neither the generalization nor
        ' the reversed realization is allowed between a class and an interface.
        f.CreateGeneralization(pack, shape, drawable)
        f.CreateRealization(pack, drawable, shape)

        Dim shown As String = Host.Run(TorvoRixAddinMenuActionsEnum.mnuCheck, pack).Single()

        Assert.Contains("Space is not allowed in ::Model::app::Shape::side length", shown)
        Assert.Contains("Comma is not allowed in ::Model::app::Shape::x,y", shown)
        Assert.Contains("Default value of ::Model::app::Shape::corners is not int", shown)
        Assert.Contains("Default value of ::Model::app::Shape::sides is not int", shown)
        Assert.Equal("false", closed.InitialValue)
        Assert.Contains("String in default value of ::Model::app::Shape::title must not be enclosed by quotation marks", shown)
        Assert.Contains("Abstract operation area in non-abstract class ::Model::app::Shape", shown)
        Assert.Contains("Operation ::Model::app::Shape::area can not be abstract and static at same time", shown)
        Assert.Contains("In generalization, both Drawable and Shape must be either UMLClasses, UMLInterfaces or UMLException", shown)
        Assert.Contains("In realization client Drawable must be UMLClass and supplier Shape must be UMLInterface", shown)
    End Sub

End Class
