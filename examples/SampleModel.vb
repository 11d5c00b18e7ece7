Imports StarUML

''' <summary>
''' The sample model that the example runs the add-in's jobs on, built through the host's factory.
''' </summary>
Public Module SampleModel

    ''' <summary>
    ''' Generic so that each factory result keeps its own interface type after naming, which lets
    ''' calls chain on it, as in Named(items.GetConnectionAt(0), "order").Multiplicity = "1" below.
    ''' </summary>
    Private Function Named(Of T As IUMLModelElement)(ByVal element As T, ByVal name As String) As T
        element.Name = name
        Return element
    End Function

    ''' <summary>
    ''' A Nothing type leaves the attribute with no type text, so callers that want a modelled type
    ''' set Type_ afterwards, as Build does for the billing attributes. An omitted initial leaves
    ''' the attribute without an initial value.
    ''' </summary>
    Private Function AddAttribute(ByVal f As IUMLFactory, ByVal owner As IUMLClassifier, ByVal name As String, ByVal type As String, Optional ByVal initial As String = Nothing) As IUMLAttribute
        Dim attr As IUMLAttribute = Named(f.CreateAttribute(owner), name)
        attr.TypeExpression = type
        attr.InitialValue = initial
        Return attr
    End Function

    ''' <summary>
    ''' Each params entry must be "name:type" with one colon. For example, "discount:double" gives a
    ''' parameter discount whose TypeExpression is double. An entry without a colon makes Split
    ''' return one part, so index 1 throws.
    ''' </summary>
    Private Function AddOperation(ByVal f As IUMLFactory, ByVal owner As IUMLClassifier, ByVal name As String, ByVal returnType As String, ParamArray ByVal params As String()) As IUMLOperation
        Dim oper As IUMLOperation = Named(f.CreateOperation(owner), name)
        For Each param As String In params
            Dim p As IUMLParameter = Named(f.CreateParameter(oper), param.Split(":"c)(0))
            p.TypeExpression = param.Split(":"c)(1)
        Next
        ' A Nothing returnType, as for constructor and destructor below, gives no return
        ' parameter. Otherwise the unnamed return parameter is created after the named ones, so it
        ' comes last in GetParameterAt order.
        If returnType IsNot Nothing Then
            Dim ret As IUMLParameter = f.CreateParameter(oper)
            ret.DirectionKind = UMLParameterDirectionKind.pdkReturn
            ret.TypeExpression = returnType
        End If
        Return oper
    End Function

    ''' <summary>
    ''' The slot is owned by the object and points at the attribute it gives a value for. The value
    ''' is kept as literal text, such as "19.5".
    ''' </summary>
    Private Function AddSlot(ByVal f As IUMLFactory, ByVal obj As IUMLObject, ByVal attr As IUMLAttribute, ByVal value As String) As IUMLAttributeLink
        Dim slot As IUMLAttributeLink = f.CreateAttributeLink(obj, attr)
        slot.ValueExpression = value
        Return slot
    End Function

    ''' <summary>
    ''' Package shop holds plain Java classes, interfaces, an enumeration and associations; package
    ''' billing holds SOLoist classes and objects of them.
    ''' </summary>
    Public Function Build(ByVal f As IUMLFactory, ByVal codeGenerationPath As String) As IUMLModel
        ' CreateModel takes no owner, so the model is the root that Pathname and tagged-value
        ' lookups climb to.
        Dim model As IUMLModel = f.CreateModel("Model")
        ' The cast reaches IncludeProfile, which IUMLModel lacks. It must come before the first
        ' TorvoRix tag below, because setting or reading a tag of a profile the model has not
        ' included throws.
        CType(model, UMLModel).IncludeProfile("TorvoRix")
        ' Program passes the full path of its third argument or of "generated". Only the model
        ' carries this tag; other elements fall back to the profile's default.
        model.SetTaggedValueAsString("TorvoRix", "DomainTagSet", "CodeGenerationPath", codeGenerationPath)

        Dim shop As IUMLPackage = Named(f.CreatePackage(model), "shop")
        Dim priced As IUMLInterface = Named(f.CreateInterface(shop), "Priced")
        AddOperation(f, priced, "price", "double")

        Dim product As IUMLClass = Named(f.CreateClass(shop), "Product")
        product.IsAbstract = True
        AddAttribute(f, product, "title", "String")
        ' AddOperation returns the operation, so it can be made abstract in the same statement.
        ' Product is abstract too, so Book and Ebook inherit describe from it.
        AddOperation(f, product, "describe", "String", "verbose:boolean").IsAbstract = True

        Dim book As IUMLClass = Named(f.CreateClass(shop), "Book")
        AddAttribute(f, book, "isbn", "String")
        AddOperation(f, book, "describe", "String", "verbose:boolean")
        AddOperation(f, book, "price", "double")
        ' The generalization and realization are owned by shop, and are also listed on the
        ' classifiers they join. That is how Book's GetGeneralizationAt and GetClientDependencyAt
        ' reach them.
        f.CreateGeneralization(shop, book, product)
        f.CreateRealization(shop, book, priced)

        ' Abstract, so that its Java compiles before Copy inherited methods gives it describe and price.
        Dim ebook As IUMLClass = Named(f.CreateClass(shop), "Ebook")
        ebook.IsAbstract = True
        f.CreateGeneralization(shop, ebook, product)
        f.CreateRealization(shop, ebook, priced)

        Dim status As IUMLEnumeration = Named(f.CreateEnumeration(shop), "Status")
        Named(f.CreateEnumerationLiteral(status), "NEW")
        Named(f.CreateEnumerationLiteral(status), "PAID")

        Dim customer As IUMLClass = Named(f.CreateClass(shop), "Customer")
        AddAttribute(f, customer, "name", "String")
        AddAttribute(f, customer, "vip", "boolean", "false")
        ' With a Nothing type, nickname has neither TypeExpression nor Type_, so Print shows
        ' nothing after "type=".
        AddAttribute(f, customer, "nickname", Nothing)
        ' Takes the name that auto naming would give the end towards Order, which it then reports.
        AddAttribute(f, customer, "order", "int")

        Dim order As IUMLClass = Named(f.CreateClass(shop), "Order")
        AddAttribute(f, order, "count", "int", "1")
        ' The initial value names a literal of the Status enumeration above, in qualified form.
        AddAttribute(f, order, "status", "Status", "Status.NEW")
        ' The multiplicity is written into the type text, so the attribute's Multiplicity property
        ' stays unset.
        AddAttribute(f, order, "notes", "String[*]")
        AddOperation(f, order, "total", "double", "discount:double")

        Dim session As IUMLClass = Named(f.CreateClass(shop), "Session")
        ' Persistence must be declared in ClassTagSet of the installed TorvoRix profile, or the
        ' tag lookup throws.
        session.SetTaggedValueAsString("TorvoRix", "ClassTagSet", "Persistence", "TRANSITORY")
        AddAttribute(f, session, "token", "String")

        ' Left without names and multiplicities, for auto naming.
        f.CreateAssociation(shop, order, customer)
        ' Connection 0 is the end at the first classifier passed (order), and 1 the end at the
        ' second (book), matching the order in which CreateAssociation makes the ends.
        Dim items As IUMLAssociation = Named(f.CreateAssociation(shop, order, book), "items")
        Named(items.GetConnectionAt(0), "order").Multiplicity = "1"
        Named(items.GetConnectionAt(1), "books").Multiplicity = "*"
        ' Only the books end is ordered; the order end keeps the default.
        items.GetConnectionAt(1).Ordering = UMLOrderingKind.okOrdered
        Dim sessions As IUMLAssociation = Named(f.CreateAssociation(shop, customer, session), "sessions")
        Named(sessions.GetConnectionAt(0), "owner").Multiplicity = "1"
        Named(sessions.GetConnectionAt(1), "session").Multiplicity = "0..1"

        ' SOLoist classes: the framework's types, a modelled constructor and destructor; objects of
        ' them, with slots, links, a nested object and a dependency, for the object structure code.
        Dim billing As IUMLPackage = Named(f.CreatePackage(model), "billing")
        ' A UMLStandard tag needs no IncludeProfile. The value is the generation folder with a
        ' trailing separator.
        billing.SetTaggedValueAsString("UMLStandard", "Default", "Implementation", codeGenerationPath & IO.Path.DirectorySeparatorChar)
        ' Real and Text are data types in billing. They are attached through Type_ rather than
        ' typed as text, so Print shows their names.
        Dim real As IUMLClassifier = Named(f.CreateDataType(billing), "Real")
        Dim text As IUMLClassifier = Named(f.CreateDataType(billing), "Text")
        Dim state As IUMLEnumeration = Named(f.CreateEnumeration(billing), "InvoiceState")
        Named(f.CreateEnumerationLiteral(state), "OPEN")
        Named(f.CreateEnumerationLiteral(state), "PAID")
        Dim invoice As IUMLClass = Named(f.CreateClass(billing), "Invoice")
        Dim amount As IUMLAttribute = AddAttribute(f, invoice, "amount", Nothing, "9.5")
        amount.Type_ = real
        AddAttribute(f, invoice, "paid", "Boolean", "false")
        AddAttribute(f, invoice, "lines", "Integer", "1")
        Dim invoiceState As IUMLAttribute = AddAttribute(f, invoice, "state", Nothing, "open")
        invoiceState.Type_ = state
        ' The returned attribute takes its Type_ in the same statement. Its initial value is the
        ' literal text //none yet.
        AddAttribute(f, invoice, "note", Nothing, "//none yet").Type_ = text
        ' "amount:Real" sets the parameter's TypeExpression to the text Real, not Type_ to the
        ' data type above. Neither operation gets a return parameter.
        AddOperation(f, invoice, "constructor", Nothing, "amount:Real")
        AddOperation(f, invoice, "destructor", Nothing)
        Dim payment As IUMLClass = Named(f.CreateClass(billing), "Payment")
        Dim paid As IUMLAttribute = AddAttribute(f, payment, "amount", Nothing)
        paid.Type_ = real
        Dim settles As IUMLAssociation = Named(f.CreateAssociation(billing, invoice, payment), "settles")
        Named(settles.GetConnectionAt(0), "invoice").Multiplicity = "1"
        Named(settles.GetConnectionAt(1), "payments").Multiplicity = "*"
        ' Navigable from the invoice only, so that the shop classes do not depend on billing.
        Dim billed As IUMLAssociation = Named(f.CreateAssociation(billing, invoice, customer), "billed")
        Named(billed.GetConnectionAt(0), "invoices").Multiplicity = "*"
        billed.GetConnectionAt(0).IsNavigable = False
        Named(billed.GetConnectionAt(1), "customer").Multiplicity = "1"
        Dim opened As IUMLAssociation = Named(f.CreateAssociation(billing, invoice, session), "opened")
        Named(opened.GetConnectionAt(0), "invoice").Multiplicity = "0..1"
        ' As with billed, end 0 at Invoice is not navigable, so Session in shop gets no reference
        ' back to billing.
        opened.GetConnectionAt(0).IsNavigable = False
        Named(opened.GetConnectionAt(1), "session").Multiplicity = "1"

        Dim invoice1 As IUMLObject = Named(f.CreateObject(billing, invoice), "invoice1")
        invoice1.StereotypeName = "return"
        AddSlot(f, invoice1, amount, "19.5")
        ' The slot gives the InvoiceState literal PAID as plain text.
        AddSlot(f, invoice1, invoiceState, "PAID")
        Dim payment1 As IUMLObject = Named(f.CreateObject(billing, payment), "payment1")
        AddSlot(f, payment1, paid, "10")
        ' This link is owned by the package, and its ends stay unnamed.
        f.CreateLink(billing, invoice1, payment1)
        ' Owned by invoice1 rather than the package, payment2 is a nested object. It is reached
        ' through invoice1's GetOwnedInstanceAt, its Namespace is Nothing, and its Pathname is
        ' ::Model::billing::invoice1::payment2.
        Dim payment2 As IUMLObject = Named(f.CreateObject(invoice1, payment), "payment2")
        AddSlot(f, payment2, paid, "9.5")
        ' This link is also owned by invoice1, so GetOwnedLinkAt lists it. Its ends take the names
        ' of the settles association's ends.
        Dim part As IUMLLink = f.CreateLink(invoice1, invoice1, payment2)
        Named(part.GetConnectionAt(0), "invoice")
        Named(part.GetConnectionAt(1), "payments")
        ' The client is an object, not a classifier, so no classifier lists this dependency among
        ' its client dependencies. It is reached only as an owned element of billing.
        Named(f.CreateDependency(billing, payment1, invoice1), "paid/settle/amount")
        Return model
    End Function

    ''' <summary>
    ''' element is Object, so the calls below are late bound on the runtime object. The type checks
    ''' are not exclusive. A package is also a classifier, so its owned elements come first, then
    ''' any attributes and operations; an enumeration gives attributes and operations before its
    ''' literals.
    ''' </summary>
    Private Function Children(ByVal element As Object) As List(Of IUMLModelElement)
        Dim list As New List(Of IUMLModelElement)
        If TypeOf element Is IUMLPackage Then
            ' For an empty owner, the count minus one is -1, so the loop body never runs.
            For i As Integer = 0 To element.GetOwnedElementCount() - 1
                list.Add(element.GetOwnedElementAt(i))
            Next
        End If
        If TypeOf element Is IUMLClassifier Then
            For i As Integer = 0 To element.GetAttributeCount() - 1
                list.Add(element.GetAttributeAt(i))
            Next
            For i As Integer = 0 To element.GetOperationCount() - 1
                list.Add(element.GetOperationAt(i))
            Next
        End If
        If TypeOf element Is IUMLEnumeration Then
            For i As Integer = 0 To element.GetLiteralCount() - 1
                list.Add(element.GetLiteralAt(i))
            Next
        End If
        If TypeOf element Is IUMLOperation Then
            For i As Integer = 0 To element.GetParameterCount() - 1
                list.Add(element.GetParameterAt(i))
            Next
        End If
        ' Associations and links always give their two ends here, in creation order.
        If TypeOf element Is IUMLAssociation OrElse TypeOf element Is IUMLLink Then
            list.Add(element.GetConnectionAt(0))
            list.Add(element.GetConnectionAt(1))
        End If
        ' Slots come first, then nested objects, then owned links; for invoice1 that means its two
        ' slots, then payment2, then the part link.
        If TypeOf element Is IUMLObject Then
            For i As Integer = 0 To element.GetSlotCount() - 1
                list.Add(element.GetSlotAt(i))
            Next
            For i As Integer = 0 To element.GetOwnedInstanceCount() - 1
                list.Add(element.GetOwnedInstanceAt(i))
            Next
            For i As Integer = 0 To element.GetOwnedLinkCount() - 1
                list.Add(element.GetOwnedLinkAt(i))
            Next
        End If
        Return list
    End Function

    ''' <summary>The first element, in model order, with that name.</summary>
    Public Function Find(ByVal element As IUMLModelElement, ByVal name As String) As IUMLModelElement
        ' The walk is depth-first and checks an element before its children, in the order Children
        ' lists them, so the first match wins. For example, "order" finds Customer's attribute
        ' before the items end of that name, because Customer precedes the associations among
        ' shop's owned elements.
        If element.Name = name Then Return element
        For Each child As IUMLModelElement In Children(element)
            Dim found As IUMLModelElement = Find(child, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>One line an element: pathname, class name, type and multiplicity where it has them.</summary>
    Public Sub Print(ByVal element As Object, ByVal indent As String)
        ' Pathname joins owner names with "::". For example, Book prints as ::Model::shop::Book
        ' followed by its class name, UMLClass.
        Dim line As String = indent & element.Pathname & "  " & element.GetClassName()
        If TypeOf element Is IUMLAttribute OrElse TypeOf element Is IUMLParameter Then
            ' A modelled Type_ wins over the type text. Invoice.amount prints type=Real, while
            ' Customer.nickname, which has neither, prints an empty type.
            line &= "  type=" & If(element.Type_ IsNot Nothing, element.Type_.Name, element.TypeExpression)
        End If
        If TypeOf element Is IUMLAttribute OrElse TypeOf element Is IUMLAssociationEnd Then
            line &= "  multiplicity=" & element.Multiplicity
        End If
        ' A slot shows its attribute's name and value, such as amount=19.5 for invoice1.
        If TypeOf element Is IUMLAttributeLink Then line &= "  " & element.Attribute.Name & "=" & element.ValueExpression
        Console.WriteLine(line)
        ' Each level adds two spaces. Elements that Children gives nothing for, such as
        ' generalizations and dependencies, print as leaves.
        For Each child As IUMLModelElement In Children(element)
            Print(child, indent & "  ")
        Next
    End Sub

End Module
