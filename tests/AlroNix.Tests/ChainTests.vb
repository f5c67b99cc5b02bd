' Drives the application's sales, storage, registry and ledger workflows end to end, the way a
' user would, and checks the results in the database. Each test logs on a fresh application and
' window, builds uniquely named master data through the private builders, commits it, then opens
' views and executes the program's controller actions on them. Popups are answered in callbacks.
' Results are always read back through a new object space, so only committed state is checked.
' Message boxes are collected in the shared dialog closer instead of blocking, so tests assert on
' the collected messages too.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module

''' <summary>
''' The job chains of sales, storage, ledger and registry through the program's own controllers:
''' objects filled in code as a user's form fills them, the controllers' actions executed on the
''' views of a window the application makes, the results read back from the database.
''' </summary>
Public Class ChainTests
    ' A test that runs into a message box goes on (and fails on what it reads back) instead of waiting for a click.
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    ''' <summary>
    ''' xUnit makes a new instance for each test, so clearing here gives each test an empty message
    ''' list even though the closer is shared between them.
    ''' </summary>
    Public Sub New()
        ' Without this, messages left by an earlier test would break the Assert.Empty and
        ' Assert.Single checks on dialogs.Messages.
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>
    ''' Gives a unique ten-character name, so records made by different tests and runs in the same
    ''' database never clash on names, document numbers or account codes built from it.
    ''' </summary>
    Private Shared Function NewName() As String
        ' "C" plus the first nine hex digits of a new GUID with no dashes, for example
        ' "C3f2a9b01c".
        Return "C" & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    ''' <summary>Selects the saved object in its class's list view and runs the simple action there; returns the view the action opens, if any.</summary>
    Private Shared Function RunOnSelected(Of T As Controller)(ByVal app As XafApplication, ByVal window As Window, ByVal selected As Object, ByVal id As String) As View
        ' A fresh object space, so the list shows what is committed; the selected object must
        ' already be saved, or GetObject below cannot find it in this space.
        Dim os = TestDatabase.NewObjectSpace(app)
        ' The list view is built for the runtime type of the selected object, so the same builder
        ' serves cash documents, storage ins and storage outs.
        Dim list = app.CreateListView(os, selected.GetType(), True)
        ' The controllers attach to the window's current view, so the list must be set before the
        ' action is looked up and run.
        window.SetView(list)
        ' The object is re-fetched into the list's own object space, because a selection must
        ' belong to the view's space.
        list.SetSelection({os.GetObject(selected)})
        Dim opened As View = Nothing
        ' The action is taken from the controller instance that this window holds, which is the
        ' instance Run executes on.
        Dim action = window.GetController(Of T)().Actions(id)
        ' Captures the view the action's ShowViewParameters create (for example the detail view
        ' opened by Make Editable); it stays Nothing when the action opens nothing.
        Dim handler As EventHandler(Of DevExpress.ExpressApp.Actions.ActionBaseEventArgs) = Sub(s, e) opened = e.ShowViewParameters.CreatedView
        AddHandler action.Executed, handler
        Run(Of T)(window, list, id)
        ' The controller stays alive with the window, so the handler is detached here; otherwise a
        ' later RunOnSelected call would fire it too and overwrite that call's result.
        RemoveHandler action.Executed, handler
        Return opened
    End Function

    ' The program's application on the test database with SysAdmin logged on, as the program starts it.
    ''' <summary>A cash desk of a new company in HUF, with its number generators, accounts and rounding.</summary>
    Private Shared Function NewCassa(ByVal os As XPObjectSpace) As LiquidAssets
        ' One name keys the company, the desk, its accounts and its two number generators, so each
        ' test gets a desk with no earlier documents or balance.
        Dim name As String = NewName()
        Dim company = os.CreateObject(Of CustomersFrom)()
        company.FullName = name
        Dim cassa = os.CreateObject(Of LiquidAssets)()
        cassa.ShortName = name
        cassa.Description = name
        cassa.LiquidAssetsType = eLiquidAssetsType.NormalCheckout
        cassa.CustomerFrom = company
        ' The desk currency is the HUF currency already in the database; if there is none,
        ' FindObject gives Nothing and the desk has no currency.
        cassa.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        ' The three accounts get codes made of a prefix plus the unique name, so the balance,
        ' minus and plus accounts never collide between desks.
        cassa.ChartOfAccounts = Account(os, "381" & name)
        cassa.ChartOfAccountsMinus = Account(os, "869" & name)
        cassa.ChartOfAccountsPlus = Account(os, "969" & name)
        ' With rounding on, finalizing adds a rounding row; the ledger test expects -2 for rows of
        ' 1000 and 232.
        cassa.IsRounding = True
        ' Keeps finalizing from printing, so tests do not depend on a printer.
        cassa.NoPrint = True
        ' "I" makes the incoming generator and "O" the outgoing one; both have four serial digits,
        ' and the tests expect the first numbers to start with 0001.
        For Each direction In {"I", "O"}
            Dim generator = os.CreateObject(Of NumberGenerator)()
            generator.ShortName = direction & name
            generator.SerialNumberDigit = 4
            If direction = "I" Then cassa.NumberGeneratorIn = generator Else cassa.NumberGeneratorOut = generator
        Next
        ' One commit saves the company, desk, accounts and generators together, before any
        ' document refers to them.
        os.CommitChanges()
        Return cassa
    End Function

    ''' <summary>A saved cash document of a new desk, opened for rows by Make Editable from the cash list, as the program opens it; counter: an account for its rows.</summary>
    Private Shared Function EditableCashDocument(ByVal app As XafApplication, ByVal window As Window, ByVal move As eCashMoveType, ByRef counter As ChartOfAccounts) As DetailView
        ' Desk, document and counter account are made in one object space and committed together
        ' before the list view re-fetches the document.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim cassa = NewCassa(os)
        ' The counter account is returned through ByRef, so callers can type it into rows and
        ' compare it with the credit side of the booked rows.
        counter = Account(os, "9" & cassa.ShortName)
        Dim document = os.CreateObject(Of GLCassa)()
        document.CustomersFrom = cassa.CustomerFrom
        document.LiquidAssets_Cassa = cassa
        document.CashMoveType = move
        ' The cash handler is given the desk's name, so it is filled with a value unique to this
        ' desk.
        document.CashHandler = cassa.ShortName
        ' Committed first, because Make Editable runs from a list built on a new object space that
        ' only sees saved documents.
        os.CommitChanges()
        ' The cast assumes Make Editable opens a detail view; if it opens nothing, the caller gets
        ' Nothing.
        Return CType(RunOnSelected(Of GLCassaVC)(app, window, document, "aMakeEditable_GLCassa"), DetailView)
    End Function

    ''' <summary>Types a row into the cash document's row fields and adds it (To table).</summary>
    Private Shared Sub AddCashRow(ByVal window As Window, ByVal view As DetailView, ByVal account As ChartOfAccounts, ByVal amount As Double)
        ' The row_ properties are the unsaved entry fields on the document; To table turns their
        ' current values into a row.
        Dim document = CType(view.CurrentObject, GLCassa)
        document.row_CashType = eCashType.eNormal
        ' The account may come from another object space, so it is re-fetched into the view's
        ' space before it is assigned.
        document.row_ChartOfAccounts = view.ObjectSpace.GetObject(account)
        document.row_AmountHUF = amount
        ' Runs on the given detail view, not on the window's current view, so the list
        ' RunOnSelected left in the window does not matter.
        Run(Of GLCassaVC)(window, view, "aToTable_GLCassa")
    End Sub

    ''' <summary>A storage with its number generators and its normal input move type, and two products.</summary>
    Private Shared Function NewStorage(ByVal os As XPObjectSpace, ByVal products As List(Of Products)) As StorageMoveType
        ' Fills the caller's list with the two new products, and returns the input move type; its
        ' Storage is the new storage.
        Dim name As String = NewName()
        Dim storage = os.CreateObject(Of Storage)()
        storage.ShortName = name
        storage.Description = name
        ' All four generators get their own prefix plus the unique name, so their keys stay
        ' distinct within one storage and between storages.
        storage.NumberGeneratorIn = Generator(os, "SI" & name)
        storage.NumberGeneratorOut = Generator(os, "SO" & name)
        storage.NumberGeneratorInS = Generator(os, "SIS" & name)
        storage.NumberGeneratorOutS = Generator(os, "SOS" & name)
        ' Both report records are made in the same session and named after the storage, so that
        ' documents of this storage have a receipt report.
        storage.ReportIn = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "In " & name}
        storage.ReportOut = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "Out " & name}
        Dim move = os.CreateObject(Of StorageMoveType)()
        move.Storage = storage
        move.MoveType = eMoveType.NormalInput
        ' One piece unit is shared by both products.
        Dim piece = os.CreateObject(Of Units)()
        piece.ShortName = "db"
        ' The products are numbered name1 and name2; the tests use index 0 as the first product
        ' and index 1 as the second.
        For i = 1 To 2
            Dim product = os.CreateObject(Of Products)()
            product.ProductNumber = name & i
            product.ShortName = name & i
            product.Units = piece
            products.Add(product)
        Next
        ' The caller's list holds objects of this object space; other object spaces must re-fetch
        ' them with GetObject.
        os.CommitChanges()
        Return move
    End Function

    ''' <summary>A saved offer out of a new company to a new customer, numbered by its own parameters.</summary>
    Private Shared Function NewOfferOut(ByVal os As XPObjectSpace) As OfferOutHeader
        ' Leaves contact, payment option and due date empty, so saving from the detail view fails
        ' validation until a test fills them.
        Dim name As String = NewName()
        Dim offer = os.CreateObject(Of OfferOutHeader)()
        ' Its own parameters and a fresh generator, so an offer's number depends on no other test.
        offer.OfferOutParameters = os.CreateObject(Of OfferOutParameters)()
        offer.OfferOutParameters.ShortName = name
        offer.OfferOutParameters.NumberGenerator = Generator(os, "OO" & name)
        ' A new seller company and a new customer; the customer's unique full name is reused by
        ' tests as a document number and contact name.
        offer.CustomersFrom = os.CreateObject(Of CustomersFrom)()
        offer.Customers = os.CreateObject(Of Customers)()
        offer.Customers.FullName = name
        os.CommitChanges()
        Return offer
    End Function

    <Fact>
    Public Sub OfferOutIsSavedOnceItsMissingFieldsAreFilledAfterTheCheckStoppedTheSave()
        ' Checks that a save blocked by validation can be repeated once the missing fields are
        ' filled, and that the data typed before the failure survives.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim offer = NewOfferOut(os)
            ' The detail view is opened on the same object space as the offer, so edits made
            ' through the offer object are the view's edits.
            window.SetView(app.CreateDetailView(os, "OfferOutHeader_DetailView", True, offer))
            Dim save = window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction
            offer.Description = "typed"
            ' The first save must throw, because contact, payment option and due date are still
            ' empty.
            Assert.Throws(Of DevExpress.Persistent.Validation.ValidationException)(Sub() save.DoExecute())
            Dim contact = os.CreateObject(Of Contacts)()
            contact.LastName = offer.Customers.FullName
            contact.Customers = offer.Customers
            offer.Contact = contact
            offer.PaymentOption = os.CreateObject(Of PaymentOption)()
            offer.PaymentOption.ShortName = contact.LastName
            offer.DateDue = Today.AddDays(30)
            ' The second save throws nothing, so the test fails here if any required field is
            ' still missing.
            save.DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                ' Read through a new object space, so the check sees the committed row, not the
                ' in-memory offer.
                Assert.Equal("typed", check.GetObjectByKey(Of OfferOutHeader)(offer.Oid).Description)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OfferRecalculatedForADayWithoutARateTakesTheLastRateBeforeIt()
        ' Checks that recalculating to HUF on a day with no rate uses the latest earlier rate.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim offer = NewOfferOut(os)
            Dim contact = os.CreateObject(Of Contacts)()
            contact.Customers = offer.Customers
            offer.Contact = contact
            offer.PaymentOption = os.CreateObject(Of PaymentOption)()
            ' The header is completed so the offer is valid once the recalculation saves it.
            offer.DateDue = Today.AddDays(30)
            ' A currency of its own whose last MNB rate is from three days ago.
            Dim currency = os.CreateObject(Of CurrencyName)()
            currency.ShortName = offer.Customers.FullName
            offer.CurrencyName = currency
            Dim rate = os.CreateObject(Of CurrencyRate)()
            rate.CurrencyName = currency
            rate.IsMNB = True
            rate.DateValid = Today.AddDays(-3)
            ' The only rate of this currency: dated three days ago and marked as an MNB rate.
            rate.RateAverage = 400
            Dim row = os.CreateObject(Of OfferOutRows)()
            row.OfferOutHeader = offer
            row.QTT = 1
            ' With a quantity of 1 and a currency price of 10, converting at 400 should give 10 ×
            ' 400 = 4000 HUF.
            row.ListPriceDEV = 10
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, "OfferOutHeader_DetailView", True, offer))
            ' The callback fills the popup's RecalcDEV object: currency to HUF mode, this currency
            ' re-fetched into the popup's space, and today as the date, for which there is no
            ' rate.
            Assert.True(AcceptPopup(Of OffersOutVC)(app, window, "aOfferOut_RecalculateDEV",
                Sub(v)
                    Dim recalc = CType(v.CurrentObject, RecalcDEV)
                    recalc.PriceMode = ePriceMode.eDEVToHUF
                    recalc.CurrencyName = v.ObjectSpace.GetObject(currency)
                    recalc.DateExecution = Today
                End Sub))
            Using check = TestDatabase.NewObjectSpace(app)
                ' Passes only if the three-day-old rate of 400 was used.
                Assert.Equal(4000.0, check.GetObjectByKey(Of OfferOutRows)(row.Oid).ListPriceHUF)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OfferOutIsMailedWithItsPDFAndNoError()
        ' Checks that mailing a final offer makes no message and leaves a mail that carries the
        ' PDF named after the document number.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim offer = NewOfferOut(os)
            ' Not editable marks the offer as final, with the customer's unique name as its
            ' document number.
            offer.IsEditable = False
            offer.DocumentNumber = offer.Customers.FullName
            offer.Contact = os.CreateObject(Of Contacts)()
            offer.Contact.Customers = offer.Customers
            offer.Contact.Email = offer.DocumentNumber & "@customer.example"
            ' The parameters get a report record, named after the document number, for the PDF to
            ' be made from.
            offer.OfferOutParameters.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = offer.DocumentNumber}
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, "OfferOutHeader_DetailView", True, offer))
            Dim choice = window.GetController(Of OffersOutPrintVC)().aOfferOutPrintChoice
            ' The first print choice is selected before the action, which reads the print choice
            ' from the selected item.
            choice.SelectedItem = choice.Items(0)
            Run(Of AlroNix.Module.Win.OfferOutVC)(window, window.View, "aGeneratePDFandSendDefaultMailClient")
            Assert.Empty(dialogs.Messages)
            ' The mail folder comes from the ALRONIX_OUTLOOK_DIR environment variable, or else an
            ' AlroNixOutlook folder under the temp path.
            Dim outlook = If(Environment.GetEnvironmentVariable("ALRONIX_OUTLOOK_DIR"), IO.Path.Combine(IO.Path.GetTempPath(), "AlroNixOutlook"))
            ' Single fails if the contact's address appears in no .eml file or in more than one;
            ' the address is unique because it is built from the document number.
            Dim mail = IO.Directory.GetFiles(outlook, "*.eml").Select(Function(f) IO.File.ReadAllText(f)).Single(Function(t) t.Contains(offer.Contact.Email))
            Assert.Contains(offer.DocumentNumber & ".pdf", mail)
        End Using
    End Sub

    <Fact>
    Public Sub OfferOutWithoutContactIsMailedOnceItHasOne()
        ' Checks that a final offer with no contact stops mailing with one message, and that the
        ' same action then succeeds on the same view once a contact is set.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim offer = NewOfferOut(os)
            ' Same final-offer setup as the PDF mailing test, but with no contact.
            With offer ' a final offer whose contact is missing
                .IsEditable = False
                .DocumentNumber = .Customers.FullName
                .OfferOutParameters.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = offer.DocumentNumber}
            End With
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, "OfferOutHeader_DetailView", True, offer))
            Dim print = window.GetController(Of AlroNix.Module.Win.OffersOutPrintVC)()
            print.aOfferOutPrintChoice.SelectedItem = print.aOfferOutPrintChoice.Items(0)
            Dim opened As View = Nothing
            ' The handler keeps the view the second, successful run opens; it is never removed,
            ' but it lives only as long as this window.
            AddHandler print.Actions("aOfferOutSendMailDeatil").Executed, Sub(s, e) opened = e.ShowViewParameters.CreatedView
            ' no contact yet: the mailing stops with a message; with the contact added it goes
            Run(Of AlroNix.Module.Win.OffersOutPrintVC)(window, window.View, "aOfferOutSendMailDeatil")
            ' Exactly one message from the refused first run; it is cleared, so the check after
            ' the second run sees only that run's messages.
            Assert.Single(dialogs.Messages)
            dialogs.Messages.Clear()
            Dim contact = os.CreateObject(Of Contacts)()
            contact.Customers = offer.Customers
            contact.Email = offer.DocumentNumber & "@customer.example"
            offer.Contact = contact
            Run(Of AlroNix.Module.Win.OffersOutPrintVC)(window, window.View, "aOfferOutSendMailDeatil")
            Assert.Empty(dialogs.Messages)
            ' The opened view's object is the mail draft; its recipients must be the contact's
            ' address.
            Assert.Equal(offer.Contact.Email, CType(opened.CurrentObject, AlroNix.Module.Win.OutlookEMail).Recipients)
        End Using
    End Sub

    <Fact>
    Public Sub OfferOutRowsWithBracesInsertedIntoTheOfferTextKeepThem()
        ' Checks that row text containing braces, which RTF uses as group delimiters, survives
        ' insertion into the offer's rich text.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Contact and payment option are set, so the header is complete.
            Dim offer = NewOfferOut(os)
            ' the header complete, so its document tab shows
            Dim contact = os.CreateObject(Of Contacts)()
            contact.Customers = offer.Customers
            offer.Contact = contact
            offer.PaymentOption = os.CreateObject(Of PaymentOption)()
            Dim row = os.CreateObject(Of OfferOutRows)()
            row.OfferOutHeader = offer
            row.ShortName = "Cable {2 m}"
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "OfferOutHeader_DetailView", True, offer)
            window.SetView(view)
            ' Builds the view's Windows editors, so the action has the rich text editor it inserts
            ' into.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Run(Of AlroNix.Module.Win.OfferOutVC)(window, view, "aInsertGridToRTFCurrentPos_OfferOut")
            ' The stored RTF is loaded into a rich text control, and its plain text is compared,
            ' so the check does not depend on how the braces are escaped.
            Using text As New DevExpress.XtraRichEdit.RichEditControl With {.RtfText = offer.DocumentBody}
                Assert.Contains("Cable {2 m}", text.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SalesChain_OfferOutWithTwoRowsIsOrderedThenIssuedDeliveredAndInvoiced()
        ' Runs one chain through offer, order, stock issue, delivery note and invoice, checking
        ' quantities and stock at each stage.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim stocked As New List(Of Products)
            ' Puts 12 of the first product and 3.5 of the second into stock, and fills stocked
            ' with both products.
            Dim storageIn = FinalizedStorageIn(app, window, stocked)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The products belong to the storage-in object space, so they are re-fetched into this
            ' one before they are used here.
            Dim products = stocked.Select(Function(p) os.GetObject(p)).ToList()
            Dim offer = NewOfferOut(os)
            Dim orderParameters = os.CreateObject(Of OrderInParameters)()
            orderParameters.ShortName = products(0).ShortName
            orderParameters.NumberGenerator = Generator(os, "OI" & products(0).ShortName)
            ' The order's invoice currency follows the offer's currency, whatever that is.
            orderParameters.CurrencyName_Invoice = offer.CurrencyName
            ' What the invoicing popup offers: the invoice and delivery note types, cash payment, shipment, the sales move of the storage.
            Dim invoiceType = os.CreateObject(Of InvoiceType)()
            invoiceType.ShortName = products(0).ShortName
            invoiceType.CustomersFrom = offer.CustomersFrom
            invoiceType.NumberGenerator = Generator(os, "IN" & products(0).ShortName)
            invoiceType.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "Invoice " & products(0).ShortName}
            Dim deliveryType = os.CreateObject(Of DeliveryNoteOutType)()
            deliveryType.ShortName = products(0).ShortName
            deliveryType.NumberGenerator = Generator(os, "DO" & products(0).ShortName)
            Dim payment = os.CreateObject(Of PaymentOption)()
            payment.ShortName = products(0).ShortName
            payment.PayMode = ePayMode.InCash
            Dim shipment = os.CreateObject(Of ShipmentOption)()
            shipment.ShortName = products(0).ShortName
            Dim sale = os.CreateObject(Of StorageMoveType)()
            ' The sales move type belongs to the storage the stock went into, so the issue takes
            ' from that stock.
            sale.Storage = os.GetObject(storageIn.Storage)
            sale.MoveType = eMoveType.Sales
            Dim vat = os.CreateObject(Of VAT)()
            vat.ShortName = products(0).ShortName
            ' 27% VAT: net rows of 3 × 1000 + 2 × 250 = 3500 give 945 of VAT and 4445 gross, the
            ' figure asserted after finalizing.
            vat.KeyValue = 0.27
            ' The offer's contact, payment and due date, as its form asks for them; the settings above saved first.
            Dim contact = os.CreateObject(Of Contacts)()
            contact.LastName = offer.Customers.FullName
            contact.Customers = offer.Customers
            offer.Contact = contact
            offer.PaymentOption = payment
            offer.DateDue = Today.AddDays(30)
            ' Commits the settings and the completed header before the view opens, so validation
            ' does not stop finalizing.
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "OfferOutHeader_DetailView", True, offer)
            window.SetView(view)
            ' Its editors, as the window shows them: adding a row puts the focus back on the product editor.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' The VAT the rows start with (a new offer takes the business default one).
            offer.row_VAT = vat
            For Each typed In {Tuple.Create(products(0), 3.0, 1000.0), Tuple.Create(products(1), 2.0, 250.0)}
                ' Each product gets this VAT too, so the row takes the same rate whichever source
                ' it is read from.
                typed.Item1.VAT = vat
                ' For each row the entry fields are filled (type, product, quantity, list price)
                ' and To table adds them as a row.
                offer.row_RowType = eRowType.IsProduct
                offer.row_Products = typed.Item1
                offer.row_QTT = typed.Item2
                offer.row_ListPriceHUF = typed.Item3
                Run(Of OffersOutVC)(window, view, "aTotable_OfferOut")
            Next
            ' Finalizing makes the offer read-only and builds its VAT summary rows; there is a
            ' single rate, so there is a single summary row.
            Run(Of OffersOutVC)(window, view, "aOffersOutFinal")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim done = check.GetObjectByKey(Of OfferOutHeader)(offer.Oid)
                Assert.False(done.IsEditable)
                Assert.Equal(4445.0, done.OfferOutVATRows.Cast(Of OfferOutVATRows)().Single().AmountBruttoHUF)
            End Using
            ' A new object space and view on the final offer, so the order is made from the
            ' committed offer, not from the editing session.
            Dim reopened = TestDatabase.NewObjectSpace(app)
            window.SetView(app.CreateDetailView(reopened, "OfferOutHeader_DetailView", True, reopened.GetObjectByKey(Of OfferOutHeader)(offer.Oid)))
            ' The popup offers one line per offer row; the line with quantity 2 is cut to 1, so
            ' the order gets quantities 1 and 3.
            Assert.True(AcceptPopup(Of OffersOutVC)(app, window, "aCreateOrderIn_From_OfferOut",
                Sub(v)
                    Dim choice = CType(v.CurrentObject, OrderInHeaderFromOfferOutRowsHeader)
                    choice.OrderInParameters = v.ObjectSpace.GetObject(orderParameters)
                    choice.OrderInHeaderFromOfferOutRowsRows.Cast(Of OrderInHeaderFromOfferOutRowsRows)().Single(Function(r) r.QTT_Process = 2).QTT_Process = 1
                    Dim rows = CType(CType(v, DetailView).FindItem("OrderInHeaderFromOfferOutRowsRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
                    ' Every line of the popup's row list is selected, so both rows become order
                    ' rows.
                    rows.SetSelection(rows.CollectionSource.List.Cast(Of Object)().ToList())
                End Sub))
            Using check = TestDatabase.NewObjectSpace(app)
                ' The order is found by the offer it was made from.
                Dim order = check.FindObject(Of OrderInHeader)(CriteriaOperator.Parse("OfferOutHeader.Oid=?", offer.Oid))
                Assert.Equal({1.0, 3.0}, order.OrderInRows.Cast(Of OrderInRows)().Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
            End Using
            ' The whole order is issued from the stock, delivered and invoiced in one step: the quantities typed on its rows and saved first.
            Dim ordered = TestDatabase.NewObjectSpace(app)
            Dim orderIn = ordered.FindObject(Of OrderInHeader)(CriteriaOperator.Parse("OfferOutHeader.Oid=?", offer.Oid))
            For Each row As OrderInRows In orderIn.OrderInRows
                row.QTT_Process = row.QTT
            Next
            ordered.CommitChanges()
            window.SetView(app.CreateDetailView(ordered, "OrderInHeader_DetailView", True, orderIn))
            ' The list of previews is taken before the action, so its last entry can be checked
            ' afterwards for the invoice.
            Dim previewed = Previews(window)
            ' One action issues stock, writes the delivery note and the invoice; the callback
            ' picks the storage, sales move type, invoice and delivery note types, payment and
            ' shipment made above.
            Assert.True(AcceptPopup(Of OrderInVC)(app, window, "aOrderInStorageOutDeliveryNoteOutInvoice",
                Sub(v)
                    Dim choice = CType(v.CurrentObject, ORI_Invoice_Popup)
                    choice.Storage = v.ObjectSpace.GetObject(sale.Storage)
                    choice.StorageMoveType = v.ObjectSpace.GetObject(sale)
                    choice.InvoiceType = v.ObjectSpace.GetObject(invoiceType)
                    choice.DeliveryNoteOutType = v.ObjectSpace.GetObject(deliveryType)
                    choice.PaymentOption = v.ObjectSpace.GetObject(payment)
                    choice.ShipmentOption = v.ObjectSpace.GetObject(shipment)
                    ' Marks the invoice as final, which the asserted invoice number beginning 0001
                    ' depends on.
                    choice.IsFinalInvoice = True
                End Sub))
            Assert.Empty(dialogs.Messages)
            ' 12 - 3 = 9 of the first product and 3.5 - 1 = 2.5 of the second are left after the
            ' issue.
            Assert.Equal(9.0, FreeStock(app, storageIn.Storage, stocked(0)))
            Assert.Equal(2.5, FreeStock(app, storageIn.Storage, stocked(1)))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim invoice = check.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("InvoiceType.Oid=?", invoiceType.Oid))
                ' The invoice type's generator is new, so this is its first number.
                Assert.StartsWith("0001", invoice.DocumentNumber)
                Assert.Equal({1.0, 3.0}, invoice.InvoiceRows.Cast(Of InvoiceRows)().Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
                ' Each invoice row points to its delivery note row, and both carry the same
                ' quantity.
                Assert.All(invoice.InvoiceRows.Cast(Of InvoiceRows)(), Sub(r) Assert.Equal(r.QTT, r.DeliveryNoteOutRows.QTT))
                ' The last preview is expected to be the invoice's, identified by the invoice Oid
                ' in it.
                Assert.Contains(invoice.Oid.ToString(), previewed.Last())
            End Using
        End Using
    End Sub

    ''' <summary>A storage in of 12 of the first product and 3.5 of the second, typed row by row (To table) and finalized; its receipt is previewed.</summary>
    Private Shared Function FinalizedStorageIn(ByVal app As XafApplication, ByVal window As Window, ByVal products As List(Of Products)) As StorageInHeader
        ' The header and move type are committed first, so the rows added later refer to saved
        ' records.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim move = NewStorage(os, products)
        Dim header = os.CreateObject(Of StorageInHeader)()
        header.Storage = move.Storage
        header.StorageMoveType = move
        os.CommitChanges()
        ' The view is created but not put into the window; Run receives it directly.
        Dim view = app.CreateDetailView(os, header)
        ' The entry fields are filled for each row (product, planned quantity), and To table adds
        ' them as rows: 12 of the first product, 3.5 of the second.
        For Each typed In {Tuple.Create(products(0), 12.0), Tuple.Create(products(1), 3.5)}
            header.row_Products = typed.Item1
            header.row_QTT_WILL = typed.Item2
            Run(Of StorageTransactionsInVC)(window, view, "aToTable_StorageIn")
        Next
        ' The previews are taken before finalizing, so the single entry afterwards is this
        ' receipt.
        Dim previewed = Previews(window)
        Run(Of StorageTransactionsInVC)(window, view, "aFinalize_StorageIn")
        Assert.Contains(header.DocumentNumber, previewed.Single())
        Return header
    End Function

    ''' <summary>A storage out of the storage's stock of the product, the quantity typed and added (To table) on its detail view.</summary>
    Private Shared Function StorageOutOf(ByVal app As XafApplication, ByVal window As Window, ByVal storage As Storage, ByVal product As Products, ByVal qtt As Double) As DetailView
        ' Makes a storage out with its own sales move type; it only works once the product has
        ' stock there, because the stock row is looked up.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim header = os.CreateObject(Of StorageOutHeader)()
        header.Storage = os.GetObject(storage)
        header.StorageMoveType = os.CreateObject(Of StorageMoveType)()
        header.StorageMoveType.Storage = header.Storage
        header.StorageMoveType.MoveType = eMoveType.Sales
        os.CommitChanges()
        Dim view = app.CreateDetailView(os, header)
        header.row_OutMode = eOutMode.eProducts
        ' The stock row for this storage and product; after a finalized storage in there is one,
        ' otherwise it is Nothing.
        header.row_StorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage.Oid=? and Products.Oid=?", storage.Oid, product.Oid))
        header.row_QTT_Will = qtt
        ' To table checks the typed quantity against the free stock; the over-issue test expects
        ' it to stop with a message and no row.
        Run(Of StorageTransactionsOutVC)(window, view, "aToTable_StorageOut")
        Return view
    End Function

    <Fact>
    Public Sub StorageChain_StockTakenInWithTwoRowsIsIssuedAndTheIssueReversed()
        ' 12 in, 5 issued leaves 7, and reversing the issue brings the free stock back to 12.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim products As New List(Of Products)
            Dim storageIn = FinalizedStorageIn(app, window, products)
            Assert.Equal(12.0, FreeStock(app, storageIn.Storage, products(0)))
            Assert.Equal(3.5, FreeStock(app, storageIn.Storage, products(1)))
            Dim view = StorageOutOf(app, window, storageIn.Storage, products(0), 5)
            Dim previewed = Previews(window)
            Run(Of StorageTransactionsOutVC)(window, view, "aFinalize_StorageOut")
            Dim issue = CType(view.CurrentObject, StorageOutHeader)
            Assert.Contains(issue.DocumentNumber, previewed.Single())
            Assert.Equal(7.0, FreeStock(app, storageIn.Storage, products(0)))
            ' The reversal runs from the storage out list with the saved issue selected, as a user
            ' starts it.
            RunOnSelected(Of StorageTransactionsOutVC)(app, window, issue, "aStorageOutStorno")
            Assert.Equal(12.0, FreeStock(app, storageIn.Storage, products(0)))
        End Using
    End Sub

    <Fact>
    Public Sub StornoOfAStorageInPutsItsRowsBackNegativeAndTakesTheStockOut()
        ' Reversing a finalized storage in writes reversal rows of -12 and -3.5 and takes the
        ' stock out again, leaving 0 of the second product.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim products As New List(Of Products)
            Dim storageIn = FinalizedStorageIn(app, window, products)
            RunOnSelected(Of StorageTransactionsInVC)(app, window, storageIn, "aStorageInStorno")
            Assert.Equal(0.0, FreeStock(app, storageIn.Storage, products(1)))
            Using check = TestDatabase.NewObjectSpace(app)
                ' The reversal rows are found by storage and the OnStorno flag.
                Dim rows = New XPCollection(Of StorageInRows)(check.Session, CriteriaOperator.Parse("StorageInHeader.Storage.Oid=? and OnStorno=True", storageIn.Storage.Oid))
                Assert.Equal({-12.0, -3.5}, rows.Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub IssuingMoreThanTheFreeStockIsRefused()
        ' 20 is more than the 12 in stock, so To table refuses with one message, adds no row, and
        ' leaves the stock at 12.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim products As New List(Of Products)
            Dim storageIn = FinalizedStorageIn(app, window, products)
            Dim view = StorageOutOf(app, window, storageIn.Storage, products(0), 20)
            ' Only a fragment of the message text is matched.
            Assert.Contains("nem áll", dialogs.Messages.Single())
            Assert.Equal(12.0, FreeStock(app, storageIn.Storage, products(0)))
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(0, check.GetObjectByKey(Of StorageOutHeader)(CType(view.CurrentObject, StorageOutHeader).Oid).StorageOutRows.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BackToEditReopensOnlyTheUnissuedRowsOfAStorageInAndASecondRunKeepsTheirQuantity()
        ' After 5 of the first product are issued, Back to edit reopens only the second row;
        ' running it twice changes nothing more and shows no message.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim products As New List(Of Products)
            Dim storageIn = FinalizedStorageIn(app, window, products)
            Dim view = StorageOutOf(app, window, storageIn.Storage, products(0), 5)
            Run(Of StorageTransactionsOutVC)(window, view, "aFinalize_StorageOut")
            RunOnSelected(Of StorageTransactionsInVC)(app, window, storageIn, "aBackToEdit_StorageInHeader")
            RunOnSelected(Of StorageTransactionsInVC)(app, window, storageIn, "aBackToEdit_StorageInHeader")
            Assert.Empty(dialogs.Messages)
            ' the row 5 of which were issued stays booked; the other goes back to planned once
            Assert.Equal(7.0, FreeStock(app, storageIn.Storage, products(0)))
            Assert.Equal(0.0, FreeStock(app, storageIn.Storage, products(1)))
            Using check = TestDatabase.NewObjectSpace(app)
                ' The rows are ordered by row index: first product first, second product second.
                Dim rows = check.GetObjectByKey(Of StorageInHeader)(storageIn.Oid).StorageInRows.Cast(Of StorageInRows)().OrderBy(Function(r) r.RowIndex).ToList()
                ' QTT is the booked quantity and QTT_Will the planned one: the first row stays
                ' booked at 12, the second goes back to a plan of 3.5 with nothing booked.
                Assert.Equal({12.0, 0.0}, rows.Select(Function(r) r.QTT).ToArray())
                Assert.Equal({0.0, 3.5}, rows.Select(Function(r) r.QTT_Will).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StorageInFromAPDACollectionTakesItsRowsAndClosesTheCollection()
        ' A PDA collection with one scanned row of 6 of the first product is imported into a
        ' storage in; afterwards the collection must be closed.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim products As New List(Of Products)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim move = NewStorage(os, products)
            Dim collection = os.CreateObject(Of StoragePDACollectionHeader)()
            collection.StoragePDAParameters = os.CreateObject(Of StoragePDAParameters)()
            ' The PDA parameters need a number generator; it gets its own unique key.
            collection.StoragePDAParameters.NumberGenerator = Generator(os, "PDA" & move.Storage.ShortName)
            Dim scanned = os.CreateObject(Of StoragePDACollectionRows)()
            scanned.StoragePDACollectionHeader = collection
            scanned.Products = products(0)
            scanned.QTT = 6
            Dim header = os.CreateObject(Of StorageInHeader)()
            header.Storage = move.Storage
            header.StorageMoveType = move
            os.CommitChanges()
            ' The storage in is opened in the window, so the popup action runs on it as the
            ' current view.
            window.SetView(app.CreateDetailView(os, header))
            ' The popup is a list; only lines of this test's collection are selected, so
            ' collections from other tests in the database are not imported.
            Assert.True(AcceptPopup(Of StorageTransactionsInVC)(app, window, "aStorageInFromPdaCollection", Sub(v) CType(v, DevExpress.ExpressApp.ListView).SetSelection(CType(v, DevExpress.ExpressApp.ListView).CollectionSource.List.Cast(Of StorageInRowsFromPDACollectionPopup)().Where(Function(p) p.StoragePDACollectionHeader.Oid = collection.Oid).ToList())))
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                ' The import gives one planned row of 6.
                Assert.Equal({6.0}, check.GetObjectByKey(Of StorageInHeader)(header.Oid).StorageInRows.Cast(Of StorageInRows)().Select(Function(r) r.QTT_Will).ToArray())
                ' imported once: the collection is no longer offered
                Assert.Equal(eStoragePDACollectionHeaderStatus.eClosed, check.GetObjectByKey(Of StoragePDACollectionHeader)(collection.Oid).StoragePDACollectionHeaderStatus)
            End Using
        End Using
    End Sub


    ' An incoming invoice registry type of a new company: VAT check at step 1, controlling at step 2, booking last.
    Private Shared Function InvoiceRegistryType(ByVal os As XPObjectSpace) As RegistryType
        ' The type, its seller company and its workflow all share one unique name.
        Dim type = os.CreateObject(Of RegistryType)()
        type.ShortName = NewName()
        type.CustomersFrom = os.CreateObject(Of CustomersFrom)()
        type.CustomersFrom.FullName = type.ShortName
        type.NumberGenerator = Generator(os, type.ShortName)
        type.RegistryDirection = eRegistryDirection.eInput
        type.RegistryMainType = eRegistryMainType.eAccount
        type.WorkflowSystem = os.CreateObject(Of WorkflowSystem)()
        type.WorkflowSystem.ShortName = type.ShortName
        type.WorkflowSystem.CustomersFrom = type.CustomersFrom
        type.WorkflowSystem.PartnerType = ePartnerType.ePayabels
        ' Three steps in this order: VAT check, controlling, and a last step without a check; only
        ' the last step has IsLastStep set.
        For Each check In {eStepFinancialType.eCheckVAT, eStepFinancialType.eCheckControlling, eStepFinancialType.eNoCheck}
            Dim stepOf = os.CreateObject(Of WorkflowSystemSteps)()
            stepOf.WorkflowSystem = type.WorkflowSystem
            stepOf.StepFinancialType = check
            ' The index is the count of the workflow's steps; the registry tests expect a new
            ' invoice to be on step 1 and to move to step 2.
            stepOf.StepIndex = type.WorkflowSystem.WorkflowSystemSteps.Count
            stepOf.ShortName = stepOf.StepIndex & ". " & type.ShortName
            stepOf.IsLastStep = check = eStepFinancialType.eNoCheck
        Next
        os.CommitChanges()
        Return type
    End Function

    ''' <summary>A new incoming invoice of 12700 HUF gross with its VAT rows typed and added (To table) on its registry detail view.</summary>
    Private Shared Function TypedInvoiceRegistry(ByVal app As XafApplication, ByVal window As Window, ByVal vatRows As Double()) As RegistryHeader
        ' The invoice's gross amount is 12700; each amount in vatRows is typed as a gross VAT row.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim type = InvoiceRegistryType(os)
        Dim registry = os.CreateObject(Of RegistryHeader)()
        registry.CustomersFrom = type.CustomersFrom
        registry.Customers = os.CreateObject(Of Customers)()
        registry.Customers.FullName = type.ShortName
        registry.HRResponsible = os.CreateObject(Of HRPerson)()
        registry.ShortName = type.ShortName
        registry.DocumentNumber = type.ShortName
        registry.RegistryType = type
        ' At 27%, gross rows of 10000 and 2700 add up to this 12700; the row 10000 alone does not
        ' cover it.
        registry.F_AmountBruttoHUF = 12700
        ' Paid in cash on the day it came (the execution and payment dates follow), with its scanned copy, in an open ledger year.
        registry.F_DateCreated = Today
        registry.F_PayMode = ePayMode.InCash
        ' A four-byte stream loaded as a file named invoice.pdf gives the registry a document
        ' file.
        registry.DocumentFile = New DevExpress.Persistent.BaseImpl.FileData(os.Session)
        registry.DocumentFile.LoadFromStream("invoice.pdf", New IO.MemoryStream({37, 80, 68, 70}))
        ' A ledger year for the current year is made only if none exists, so repeated runs on the
        ' same database make no duplicate years.
        If os.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", Today.Year)) Is Nothing Then os.CreateObject(Of ChartOfAccountsYear)().AccountYear = Today.Year
        Dim vat = os.CreateObject(Of VAT)()
        vat.ShortName = type.ShortName
        vat.KeyValue = 0.27
        os.CommitChanges()
        ' The view is made on the registry's object space, so rows added through the entry fields
        ' belong to the registry.
        Dim view = app.CreateDetailView(os, "RegistryHeader_DetailView", True, registry)
        For Each amount In vatRows
            registry.row_VAT = vat
            registry.row_VAT_BruttoAmount = amount
            Run(Of RegistryFinancialVC)(window, view, "aToTable_RRF")
        Next
        Return registry
    End Function

    <Fact>
    Public Sub RegistryChain_IncomingInvoiceWithItsVATRowsGoesToItsNextStepWithATaskAndTheChoiceIsNotKept()
        ' Gross VAT rows of 10000 and 2700 cover the 12700 invoice, so the invoice goes from step
        ' 1 to step 2.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim registry = TypedInvoiceRegistry(app, window, {10000, 2700})
            ' The popup's description is typed in; it must become the description of the new task.
            Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistryGotoNextStep", Sub(v) CType(v.CurrentObject, RegistryChoiceNextStep).Description = "check it"))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim moved = check.GetObjectByKey(Of RegistryHeader)(registry.Oid)
                Assert.Equal(2, moved.CurrentWorkflowSystemSteps.StepIndex)
                Assert.Equal(2, moved.RegistryRowsFinancial.Count)
                ' The new task is found by registry and the NotStarted status.
                Dim task = check.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader.Oid=? and Status=?", registry.Oid, DevExpress.Persistent.Base.General.TaskStatus.NotStarted))
                Assert.Equal("check it", task.Description)
                ' The popup's choice object must not be saved for this registry.
                Assert.Null(check.FindObject(Of RegistryChoiceNextStep)(CriteriaOperator.Parse("RegistryHeader.Oid=?", registry.Oid)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceWhoseVATRowsDoNotCoverItsGrossAmountDoesNotGoOn()
        ' A single VAT row of 10000 does not cover the gross 12700, so moving to the next step
        ' throws; the step stays at 1 and no task is made.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim registry = TypedInvoiceRegistry(app, window, {10000})
            ' The popup callback does nothing; the action is expected to throw before the popup's
            ' result matters.
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() AcceptPopup(Of RegistryVC)(app, window, "aRegistryGotoNextStep", Sub(v)
                                                                                                                             End Sub))
            ' Only a fragment of the exception message is matched.
            Assert.Contains("Áfára", ex.Message)
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(1, check.GetObjectByKey(Of RegistryHeader)(registry.Oid).CurrentWorkflowSystemSteps.StepIndex)
                Assert.Null(check.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader.Oid=?", registry.Oid)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub VATReportTakesTheRegistryRowsFromTheFirstDayToTheEndOfTheLastDay()
        ' Four registries are made with VAT dates around one month; only the first day and the
        ' afternoon of the last day fall in the report.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim type = InvoiceRegistryType(os)
            Dim vat = os.CreateObject(Of VAT)()
            vat.ShortName = type.ShortName
            vat.KeyValue = 0.27
            ' The report covers the whole month that starts on this day.
            Dim first As New Date(2026, 3, 1)
            ' A registry a VAT date (its rows share it): the day before, the first day, the last day's afternoon, the day after.
            For Each typed In {Tuple.Create(first.AddHours(-1), 25400.0), Tuple.Create(first, 12700.0), Tuple.Create(first.AddMonths(1).AddHours(-9), 1270.0), Tuple.Create(first.AddMonths(1), 127.0)}
                Dim registry = os.CreateObject(Of RegistryHeader)()
                registry.CustomersFrom = type.CustomersFrom
                registry.Customers = type.CustomersFrom
                registry.RegistryType = type
                ' Each registry is made final before the report reads it.
                registry.IsEditable = False
                Dim row = os.CreateObject(Of RegistryRowsFinancial)()
                row.RegistryHeader = registry
                row.VAT = vat
                row.BruttoAmount = typed.Item2
                ' The VAT date is set on the header; the rows are dated by it.
                registry.F_DateVAT = typed.Item1
            Next
            Dim report = os.CreateObject(Of VATReport)()
            report.ShortName = type.ShortName
            report.CustomersFrom = type.CustomersFrom
            report.DateFrom = first
            ' DateTo is the last day at midnight; the last day's afternoon is counted, so the
            ' report includes the whole of the last day.
            report.DateTo = first.AddMonths(1).AddDays(-1)
            report.DateVAT = report.DateTo
            os.CommitChanges()
            Run(Of VATReportVC)(window, app.CreateDetailView(os, "VATReport_DetailView", True, report), "aGenerateVATReport")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = New XPCollection(Of VATReportDetail)(check.Session, CriteriaOperator.Parse("VATReport.Oid=?", report.Oid))
                ' At 27%, gross 12700 holds 2700 of VAT and gross 1270 holds 270; amounts from
                ' days outside the range would add more values.
                Assert.Equal({270.0, 2700.0}, rows.Select(Function(r) r.AmountVATIn).OrderBy(Function(a) a).ToArray())
            End Using
        End Using
    End Sub

    ''' <summary>With the form program set, the check hands it the very file the create action opens in it, a 16-digit account whole in it.</summary>
    <Fact>
    Public Sub VATReportCheckHandsTheFormProgramTheFileTheCreateActionOpens()
        ' Create and Check both work on one XML file in the temp folder, named after the report;
        ' Check must hand the form program that file unchanged.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' The form program path is set in the model options to a program that exits at once,
            ' so Check gets as far as calling it.
            CType(app.Model.Options, IModelOptionsExtender).NAVProgramPath = "/bin/true"
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim report = os.CreateObject(Of VATReport)()
            report.ShortName = NewName()
            report.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            report.CustomersFrom.FullName = report.ShortName
            report.CustomersFrom.VATNumber = "12345678-1-12"
            ' The seller's default bank account; the second eight-digit group of its number must
            ' appear whole in the field the assertion names.
            Dim account = os.CreateObject(Of CustomerBankAccounts)()
            account.Customers = report.CustomersFrom
            account.AccountNumber = "11111111-22222222"
            account.IsDefault = True
            report.DateFrom = New Date(2026, 3, 1)
            report.DateTo = New Date(2026, 3, 31)
            report.DateVAT = report.DateTo
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "VATReport_DetailView", True, report)
            ' The path the test expects Create to write to: the report's ShortName with .xml, in
            ' the temp folder.
            Dim file = IO.Path.Combine(IO.Path.GetTempPath(), report.ShortName & ".xml")
            Run(Of VATReportVC)(window, view, "aVATReport_Create65XML")
            Dim opened = IO.File.ReadAllText(file)
            ' Check runs after the file was read, so any rewrite by Check shows up as a difference
            ' below.
            Run(Of VATReportVC)(window, view, "aVATReport_Check65XML")
            Assert.Equal(opened, IO.File.ReadAllText(file))
            Assert.Contains("<mezo eazon=""0A0001G002A"">22222222</mezo>", opened)
        End Using
    End Sub

    <Fact>
    Public Sub LedgerChain_CashDocumentWithTwoRowsIsFinalizedRoundedNumberedAndReversed()
        ' An incoming cash document with rows of 1000 and 232 is finalized: a rounding row of -2
        ' makes the total 1230, the number is 0001, and the reversal clears it.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim income As ChartOfAccounts = Nothing
            Dim view = EditableCashDocument(app, window, eCashMoveType.eIn, income)
            AddCashRow(window, view, income, 1000)
            AddCashRow(window, view, income, 232)
            Dim oid = CType(view.CurrentObject, GLCassa).Oid
            ' Finalizing runs on the editable view from Make Editable.
            Run(Of GLCassaVC)(window, view, "aFinal_GLCassa")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim done = check.GetObjectByKey(Of GLCassa)(oid)
                Assert.False(done.IsEditable)
                Assert.StartsWith("0001", done.DocumentNumber)
                Dim rows = done.GLRows.Cast(Of GLRows)().ToList()
                ' Three ledger rows: the two typed amounts and the rounding row of -2 that the
                ' desk's rounding adds.
                Assert.Equal({-2.0, 232.0, 1000.0}, rows.Select(Function(r) r.InAmountHUF).OrderBy(Function(a) a).ToArray())
                ' Each net row debits the desk's balance account and credits the counter account
                ' typed on the rows.
                Assert.All(rows.Where(Function(r) r.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow), Sub(r)
                                                                                                 Assert.Equal(done.LiquidAssets_Cassa.ChartOfAccounts.Oid, r.DebitChartOfAccounts.Oid)
                                                                                                 Assert.Equal(income.Oid, r.CreditChartOfAccounts.Oid)
                                                                                             End Sub)
                Assert.Equal(1230.0, done.TotalInAmountHUF)
            End Using
            ' The reversal runs from the cash list with the finalized document selected.
            RunOnSelected(Of GLCassaVC)(app, window, view.CurrentObject, "aStorno_GLCassa")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim reversed = check.GetObjectByKey(Of GLCassa)(oid)
                Assert.True(reversed.IsStorno)
                ' Afterwards the reversed document has no ledger rows and a total of 0.
                Assert.Equal(0, reversed.GLRows.Count)
                Assert.Equal(0.0, reversed.TotalInAmountHUF)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PartnersFinalizedCashOfTheMonthCountsTowardsItsCashLimit()
        ' Finalizes 1,000,000 from one partner, then asks a second document of the month about a
        ' further 600,000 from the same partner.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim income As ChartOfAccounts = Nothing
            Dim view = EditableCashDocument(app, window, eCashMoveType.eIn, income)
            ' The partner is made in the first view's object space and set as the row customer
            ' before the row is added.
            Dim partner = view.ObjectSpace.CreateObject(Of Customers)()
            CType(view.CurrentObject, GLCassa).row_Customer = partner
            AddCashRow(window, view, income, 1000000)
            Run(Of GLCassaVC)(window, view, "aFinal_GLCassa")
            ' a second document of the month takes 600,000 from the same partner: 1,600,000 in all
            Dim second = EditableCashDocument(app, window, eCashMoveType.eIn, income)
            Dim os = CType(second.ObjectSpace, XPObjectSpace)
            Dim other = CType(second.CurrentObject, GLCassa)
            ' The call gets the second document's execution date and 600,000 as the new amount;
            ' the test expects False.
            Assert.False(other.CheckIfPartnerCashFlowsInMonthGreaterThan1500000(os, other, os.GetObject(partner), other.DateExecution, 600000, 0))
        End Using
    End Sub

    <Fact>
    Public Sub CashRowOfAForintDeskPaidInEuroKeepsItsEuroAmount()
        ' 40000 HUF at a rate of 400 gives 100 EUR, and both amounts must be kept on the row.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim income As ChartOfAccounts = Nothing
            Dim view = EditableCashDocument(app, window, eCashMoveType.eIn, income)
            Dim document = CType(view.CurrentObject, GLCassa)
            document.row_CashType = eCashType.eNormal
            document.row_ChartOfAccounts = view.ObjectSpace.GetObject(income)
            ' Assumes an EUR currency is already in the database.
            document.row_CurrencyName2 = view.ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='EUR'"))
            document.row_CurrencyRate = 400
            ' 40,000 HUF at 400 is 100 EUR
            document.row_AmountHUF = 40000
            Run(Of GLCassaVC)(window, view, "aToTable_GLCassa")
            Using check = TestDatabase.NewObjectSpace(app)
                ' The row is found by the document's Oid, read in a new object space, so To table
                ' must have saved it.
                Dim row = check.FindObject(Of GLRows)(CriteriaOperator.Parse("GLHeader.Oid=?", document.Oid))
                Assert.Equal({40000.0, 100.0}, {row.InAmountHUF, row.InAmountDEV2})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CashPaidOutBeyondTheDeskBalanceIsRefused()
        ' The new desk has no balance, so finalizing a payout of 100 must throw and leave the
        ' document without a number.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim cost As ChartOfAccounts = Nothing
            Dim view = EditableCashDocument(app, window, eCashMoveType.eOut, cost)
            AddCashRow(window, view, cost, 100)
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Run(Of GLCassaVC)(window, view, "aFinal_GLCassa"))
            ' Only a fragment of the exception message is matched.
            Assert.Contains("mínuszba", ex.Message)
            Using check = TestDatabase.NewObjectSpace(app)
                ' The document number must still be empty after the refused finalize.
                Assert.Equal("", check.GetObjectByKey(Of GLCassa)(CType(view.CurrentObject, GLCassa).Oid).DocumentNumber)
            End Using
        End Using
    End Sub
End Class
