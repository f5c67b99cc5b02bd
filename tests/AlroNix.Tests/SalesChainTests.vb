' Drives sales document chains through the program's own view controllers against a shared test
' database. The chains covered are a final invoice's credit note and factoring, outgoing orders
' received into stock, advance proformas, invoicing of delivered rows and mailing an invoice.
' FinalInvoice commits a complete invoice with its order and stock, Selected puts an object into a
' list view window, and Press executes a controller action, filling and accepting its popup when
' it has one. Each test builds data in one object space, presses actions in windows over other
' object spaces, and reads outcomes back through a fresh object space so only committed results
' are checked.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module

''' <summary>
''' Sales job chains after the invoice: its credit note and factoring, run through the program's
''' own controllers in the frames of the views, as their buttons run them; results read back from
''' the database.
''' </summary>
Public Class SalesChainTests
    ''' <summary>
    ''' Shared dialog closer: messages the controllers raise land in its Messages list instead of
    ''' blocking on a dialog, so tests assert on them afterwards.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        ' xUnit builds a new instance for each test, so clearing here keeps one test's messages
        ' from leaking into the next test's assertions on the shared list.
        dialogs.Messages.Clear()
    End Sub

    Friend Shared Function NewName() As String
        ' "S" plus the first 9 hex digits of a new GUID, 10 characters in all. It keeps names,
        ' number-generator prefixes and document numbers from colliding between tests and runs on
        ' the shared database.
        Return "S" & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    ''' <summary>
    ''' Presses the action of the controller in the frame as its button does: a popup action's view
    ''' opens in a popup window with the controllers, is filled, and its OK pressed. Returns the view
    ''' the action shows, if any.
    ''' </summary>
    Friend Shared Function Press(Of T As Controller)(ByVal frame As Frame, ByVal id As String, Optional ByVal fill As Action(Of View) = Nothing) As View
        ' The action is looked up by id on the frame's instance of controller T, so the frame must
        ' already hold that controller.
        Dim action = frame.GetController(Of T)().Actions(id)
        Dim shown As View = Nothing
        ' Captures the view the action creates, if any, from its show-view parameters; shown stays
        ' Nothing when the action shows nothing.
        Dim handler As EventHandler(Of ActionBaseEventArgs) = Sub(s, e) shown = e.ShowViewParameters.CreatedView
        AddHandler action.Executed, handler
        If TypeOf action Is SimpleAction Then
            ' DoExecute runs the action as a click does, including its Execute handlers and then
            ' Executed, which fills shown.
            CType(action, SimpleAction).DoExecute()
        Else
            ' Anything that is not a SimpleAction is cast as a popup action. For this path fill is
            ' called unconditionally, so callers pressing popup actions pass one.
            Dim popupAction = CType(action, PopupWindowShowAction)
            Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
            ' The popup gets every registered controller plus the DialogController, so its view
            ' runs the same controllers a real popup window would.
            Dim controllers = frame.Application.CreateControllers(GetType(Controller))
            controllers.Add(dialog)
            Using popup = frame.Application.CreateWindow(TemplateContext.PopupWindow, controllers, False)
                ' GetPopupWindowParams raises the action's own handler that builds the popup view
                ' and its object.
                popup.SetView(popupAction.GetPopupWindowParams().View)
                fill(popup.View)
                ' Accept runs the popup action's accept logic with this window and dialog when OK
                ' executes, which is what raises the action's Execute and Executed events.
                AddHandler dialog.AcceptAction.Execute, Sub(s, e) popupAction.Accept(popup, dialog)
                ' Pressing OK after the view is filled makes the values set in fill part of what
                ' the action accepts; disposing the window afterwards closes the popup.
                dialog.AcceptAction.DoExecute()
            End Using
        End If
        ' Removed so repeated presses of the same action, as in the credit-note test, do not stack
        ' handlers that overwrite shown.
        RemoveHandler action.Executed, handler
        Return shown
    End Function

    ''' <summary>A window showing the list view (by id) of the object's class with the object selected.</summary>
    Friend Shared Function Selected(ByVal app As XafApplication, ByVal listViewId As String, ByVal obj As Object) As Window
        ' A separate object space for the list, so the selected object is a copy that the action's
        ' own saves and refreshes act on, not the caller's instance.
        Dim os = TestDatabase.NewObjectSpace(app)
        ' The collection source covers the whole class of obj, and the list view id picks the
        ' model's columns and filter.
        Dim list = app.CreateListView(listViewId, New CollectionSource(os, obj.GetType()), True)
        Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
        window.SetView(list)
        ' Selection needs objects of the list's own object space, hence GetObject. Actions that
        ' need a selected object are enabled only once this selection exists.
        list.SetSelection({os.GetObject(obj)})
        Return window
    End Function

    ''' <summary>A final invoice of an order of a new customer in HUF: 3 × 1000 and 2 × 250 at 27% VAT, paid in cash; the storage its goods came from, 5 of each left there.</summary>
    Friend Shared Function FinalInvoice(ByVal os As XPObjectSpace, ByRef storage As Storage) As InvoiceHeader
        ' One name ties all created reference data together, and the generator prefixes built from
        ' it keep this test's document numbering separate.
        Dim name As String = NewName()
        Dim vat = os.CreateObject(Of VAT)()
        vat.ShortName = name
        ' 27% VAT: the invoice totals 3 × 1000 + 2 × 250 = 3500 net and 3500 × 1.27 = 4445 gross.
        vat.KeyValue = 0.27
        Dim parameters = os.CreateObject(Of OrderInParameters)()
        parameters.ShortName = name
        parameters.NumberGenerator = Generator(os, "OI" & name)
        parameters.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        parameters.ShipmentOption = os.CreateObject(Of ShipmentOption)()
        parameters.ShipmentOption.ShortName = name
        parameters.InvoiceType = os.CreateObject(Of InvoiceType)()
        parameters.InvoiceType.ShortName = name
        parameters.InvoiceType.NumberGenerator = Generator(os, "IN" & name)
        ' Returned to the caller through the ByRef parameter. Callers that pass Nothing just
        ' discard it.
        storage = os.CreateObject(Of Storage)()
        storage.ShortName = name
        storage.NumberGeneratorIn = Generator(os, "SI" & name)
        ' The storage's incoming report is what a stock-in preview is shown with; one test clears
        ' it to take the other path.
        storage.ReportIn = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "In " & name}
        Dim piece = os.CreateObject(Of Units)()
        piece.ShortName = "db"
        ' A stock-in on the storage whose rows below give each product 5 free pieces.
        Dim stockIn = os.CreateObject(Of StorageInHeader)()
        stockIn.Storage = storage
        Dim order = os.CreateObject(Of OrderInHeader)()
        order.OrderInParameters = parameters
        Dim invoice = os.CreateObject(Of InvoiceHeader)()
        invoice.InvoiceType = parameters.InvoiceType
        invoice.CustomersFrom = os.CreateObject(Of CustomersFrom)()
        invoice.CustomersFrom.FullName = name
        invoice.Customers = os.CreateObject(Of Customers)()
        invoice.Customers.FullName = name
        invoice.PaymentOption = os.CreateObject(Of PaymentOption)()
        invoice.PaymentOption.ShortName = name
        invoice.PaymentOption.PayMode = ePayMode.InCash
        invoice.CurrencyName = parameters.CurrencyName
        invoice.DocumentNumber = name
        ' A non-editable invoice is the finalized state the credit note action starts from.
        invoice.IsEditable = False
        ' Each tuple is a sold quantity and a HUF list price; the quantity also suffixes the
        ' product name, giving products named name & "3" and name & "2".
        For Each sold In {Tuple.Create(3.0, 1000.0), Tuple.Create(2.0, 250.0)}
            Dim row = os.CreateObject(Of OrderInRows)()
            row.OrderInHeader = order
            row.Products = os.CreateObject(Of Products)()
            row.Products.ShortName = name & sold.Item1
            row.QTT = sold.Item1
            Dim kept = os.CreateObject(Of StorageInRows)()
            kept.StorageInHeader = stockIn
            kept.Products = row.Products
            ' 5 kept of each product: a credit note giving back 1 and 2 raises them to 6 and 7.
            kept.QTT = 5
            Dim invoiced = os.CreateObject(Of InvoiceRows)()
            invoiced.InvoiceHeader = invoice
            ' Linking each invoice row to its order row chains the invoice back to the order and
            ' its parameters.
            invoiced.OrderInRows = row
            invoiced.ShortName = row.Products.ShortName
            invoiced.Units = piece
            invoiced.VAT = vat
            invoiced.QTT = sold.Item1
            invoiced.ListPriceHUF = sold.Item2
        Next
        ' One commit saves the whole graph, so the actions, which read through their own object
        ' spaces, find it.
        os.CommitChanges()
        Return invoice
    End Function

    ''' <summary>Finalizes the delivery note in of the window into the storage by the move type, as its button does; returns the free quantities the storage then holds, smallest first.</summary>
    Friend Shared Function FinalizedIntoStorage(ByVal app As XafApplication, ByVal window As Window, ByVal storage As Storage, ByVal input As StorageMoveType) As Double()
        ' Marks any report preview as handled so finalizing opens no preview window during the
        ' test.
        AddHandler window.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().CustomShowPreview, Sub(s, e) e.Handled = True
        Press(Of DeliveryNoteInVC)(window, "aFinalize_And_Storage_DeliveryNoteIn",
            Sub(v)
                ' The popup object carries the storage and move type the finalize action books
                ' into; both are moved into the popup's object space before assignment.
                Dim target = CType(v.CurrentObject, DeliveryNoteInToStorageInHeader)
                target.Storage = v.ObjectSpace.GetObject(storage)
                target.StorageMoveType = v.ObjectSpace.GetObject(input)
            End Sub)
        Using check = TestDatabase.NewObjectSpace(app)
            ' A fresh session reads the storage's balance rows after the commit; sorting makes the
            ' comparison independent of row order. For example, receiving 6 and 4 gives {4, 6}.
            Return New XPCollection(Of StorageComputed)(check.Session, CriteriaOperator.Parse("Storage.Oid=?", storage.Oid)).Select(Function(c) c.QTTFree).OrderBy(Function(q) q).ToArray()
        End Using
    End Function

    ''' <summary>The credit note of the invoice made by the invoice list's Create Credit Note, shown in a window, taking the goods back into the storage by a credit-note move, and saved; returns the window.</summary>
    Friend Shared Function SavedCreditNote(ByVal app As XafApplication, ByVal invoice As InvoiceHeader, ByVal storage As Storage) As Window
        ' The credit note action returns the detail view it creates for the selected invoice, and
        ' Press hands that view back.
        Dim note = CType(Press(Of InvoiceVC)(Selected(app, "InvoiceHeader_ListView", invoice), "aCreateInvoiceCreditNote"), DetailView)
        ' The view is placed in its own window so the window's controllers, the Save action among
        ' them, act on it.
        Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
        window.SetView(note)
        Dim header = CType(note.CurrentObject, InvoiceCreditNoteHeader)
        header.Storage = note.ObjectSpace.GetObject(storage)
        ' A new move type of kind CreditNote on the same storage is what lets finalizing take the
        ' goods back in as a credit-note move.
        header.StorageMoveType = note.ObjectSpace.CreateObject(Of StorageMoveType)()
        header.StorageMoveType.Storage = header.Storage
        header.StorageMoveType.MoveType = eMoveType.CreditNote
        header.DateExecution = Today
        ' Saving commits the header so the add-rows and finalize actions work on a stored credit
        ' note.
        window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
        Return window
    End Function

    ''' <summary>Adds one of each row of the credit note's invoice to the credit note in the view, through its rows list's Add Rows popup.</summary>
    Friend Shared Sub AddedBackOneOfEachRow(ByVal note As DetailView)
        ' The rows editor's nested list view has its own frame, and the add-rows action belongs to
        ' the controller in that frame, not the outer window.
        Press(Of InvoiceCreditNote_VC)(CType(note.FindItem("InvoiceCreditNoteRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.Frame, "aInvoiceCreditNoteHeader_AddRows",
            Sub(v)
                For Each row As InvoiceRows In CType(v, DevExpress.ExpressApp.ListView).CollectionSource.List
                    ' QTT_Will is the quantity to give back on each offered invoice row. With 1 of
                    ' each on the FinalInvoice data the credit note gets rows of -1 and -1.
                    row.QTT_Will = 1
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub CreditNoteChain_TwoRowsOfAFinalInvoiceComeBackNegativeIntoTheStockAndTheInvoiceIsFactored()
        Using app = LoggedOnApplication()
            Dim storage As Storage = Nothing
            Dim invoice = FinalInvoice(TestDatabase.NewObjectSpace(app), storage)
            Dim window = SavedCreditNote(app, invoice, storage)
            Dim note = CType(window.View, DetailView)
            Dim header = CType(note.CurrentObject, InvoiceCreditNoteHeader)
            ' Frame of the nested rows list, where the add-rows action lives; it is pressed twice
            ' below.
            Dim rows = CType(note.FindItem("InvoiceCreditNoteRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.Frame
            ' Giving back more than was sold is refused: nothing is added.
            Dim giveBack = Function(first As Double, second As Double) New Action(Of View)(
                Sub(v)
                    For Each row As InvoiceRows In CType(v, DevExpress.ExpressApp.ListView).CollectionSource.List
                        ' The two offered rows are told apart by their sold quantity. giveBack(4,
                        ' 0) asks 4 of the row sold 3, and giveBack(1, 2) asks 1 of 3 and 2 of 2.
                        row.QTT_Will = If(row.QTT = 3, first, second)
                    Next
                End Sub)
            ' 4 is more than the 3 sold, so the controller refuses and reports the invoice by its
            ' number.
            Press(Of InvoiceCreditNote_VC)(rows, "aInvoiceCreditNoteHeader_AddRows", giveBack(4, 0))
            Assert.Contains(dialogs.Messages, Function(m) m.Contains(invoice.DocumentNumber))
            ' The refusal leaves the credit note without any rows.
            Assert.Equal(0, header.InvoiceCreditNoteRows.Count)
            Press(Of InvoiceCreditNote_VC)(rows, "aInvoiceCreditNoteHeader_AddRows", giveBack(1, 2))
            Dim previewed As New List(Of String)
            AddHandler window.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().CustomShowPreview,
                Sub(s, e)
                    ' The criterion of each preview is kept so the assertion below can see which
                    ' document was previewed.
                    previewed.Add(e.Criteria.ToString())
                    e.Handled = True
                End Sub
            Press(Of InvoiceCreditNote_VC)(window, "aInvoiceCreditNoteHeader_Finalize")
            ' Any message raised from here on must name the invoice; none from another document is
            ' expected.
            Assert.All(dialogs.Messages, Sub(m) Assert.Contains(invoice.DocumentNumber, m))
            Using check = TestDatabase.NewObjectSpace(app)
                ' The finalized credit note is found as a credit-note invoice whose ConnectInfo
                ' carries the original invoice's number.
                Dim credit = check.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("IsCreditNote=True And ConnectInfo=?", invoice.DocumentNumber))
                ' A fresh generator starts at 0001, so the credit note is the first number of its
                ' invoice type's generator.
                Assert.StartsWith("0001", credit.DocumentNumber)
                ' Exactly one preview, of a stock-in header of this storage whose number begins
                ' 0002 on the storage's in generator.
                Assert.StartsWith("[StorageInHeader.DocumentNumber] = '0002", previewed.Single())
                ' Returned quantities are stored negative: 1 and 2 become -1 and -2.
                Assert.Equal({-2.0, -1.0}, credit.InvoiceRows.Cast(Of InvoiceRows)().Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
                ' The single 27% VAT row totals the returned goods: (1 × 1000 + 2 × 250) × 1.27 =
                ' 1905 gross, stored as -1905.
                Assert.Equal(-1905.0, credit.InvoiceVATRows.Cast(Of InvoiceVATRows)().Single().AmountBruttoHUF)
                Dim stocks = New XPCollection(Of StorageComputed)(check.Session, CriteriaOperator.Parse("Storage.Oid=?", storage.Oid))
                ' 5 + 1 = 6 and 5 + 2 = 7 free after the goods come back.
                Assert.Equal({6.0, 7.0}, stocks.Select(Function(c) c.QTTFree).OrderBy(Function(q) q).ToArray())
                ' The credit-note move books the goods as free at once, leaving nothing reserved
                ' for input.
                Assert.All(stocks, Sub(c) Assert.Equal(0.0, c.QTTReservedIn))
                ' The move events of this storage's stock-in rows record the same free quantities
                ' after the move.
                Assert.Equal({6.0, 7.0}, New XPCollection(Of StorageMoveEvents)(check.Session, CriteriaOperator.Parse("StorageInRows.StorageInHeader.Storage.Oid=?", storage.Oid)).Select(Function(m) m.QTT_Free_After).OrderBy(Function(q) q).ToArray())
            End Using
            ' The invoice is marked for factoring, sent to the bank and put into a factoring contract.
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim factoring = os.CreateObject(Of InvoiceFactoringParameter)()
            ' The factoring parameter needs its own number generator; sending to the bank numbers
            ' from it, hence 0001 below.
            factoring.NumberGenerator = Generator(os, "F" & invoice.DocumentNumber)
            os.CommitChanges()
            ' Marks the invoice for factoring from the main invoice list.
            Press(Of InvoiceFactoring_VC)(Selected(app, "InvoiceHeader_ListView", invoice), "aFactoringSet")
            ' The not-sent factoring list shows the marked invoice; its send popup takes the
            ' parameter, moved into the popup's object space.
            Press(Of InvoiceFactoring_VC)(Selected(app, "InvoiceHeader_ListView_Factoring_Not_Send", invoice), "aFactoringSendToBank",
                Sub(v) CType(v.CurrentObject, InvoiceFactoringPopup).InvoiceFactoringParameter = v.ObjectSpace.GetObject(factoring))
            ' The sent list shows it next; the contract popup gets the invoice's number as its
            ' document number and a 12 percent interest.
            Press(Of InvoiceFactoring_VC)(Selected(app, "InvoiceHeader_ListView_Factoring_Sended", invoice), "aFactoringCreate",
                Sub(v)
                    Dim contract = CType(v.CurrentObject, InvoiceFactoringHeaderPopup)
                    contract.DocumentNumber = invoice.DocumentNumber
                    contract.InterestPercent = 12
                End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                ' Read by key in a fresh space so the flags and links set by the three actions are
                ' checked as committed.
                Dim factored = check.GetObjectByKey(Of InvoiceHeader)(invoice.Oid)
                Assert.True(factored.Factoring_Send)
                Assert.StartsWith("0001", factored.Factoring_Send_Number)
                ' The factoring row links the invoice to the contract header created above.
                Assert.Equal(invoice.DocumentNumber, factored.InvoiceFactoringRows.InvoiceFactoringHeader.DocumentNumber)
            End Using
            Assert.All(dialogs.Messages, Sub(m) Assert.Contains(invoice.DocumentNumber, m))
        End Using
    End Sub

    <Fact>
    Public Sub CreditNoteOfAStorageWithoutAnIncomingReportPreviewsItsCreditInvoiceAndClosesTheView()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim storage As Storage = Nothing
            Dim invoice = FinalInvoice(os, storage)
            ' Without an incoming report on the storage, finalizing previews the credit invoice
            ' through its invoice type's report instead of a stock-in.
            storage.ReportIn = Nothing
            invoice.InvoiceType.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "Invoice " & invoice.DocumentNumber}
            os.CommitChanges()
            Dim window = SavedCreditNote(app, invoice, storage)
            Dim note = CType(window.View, DetailView)
            AddedBackOneOfEachRow(note)
            ' Collects the criteria of previews opened in this window, read below.
            Dim previewed = Previews(window)
            Dim closed As Boolean = False
            ' Set when the credit note's view is closed by the finalize action.
            AddHandler note.Closed, Sub(s, e) closed = True
            Press(Of InvoiceCreditNote_VC)(window, "aInvoiceCreditNoteHeader_Finalize")
            Assert.Empty(dialogs.Messages)
            ' The one preview is filtered on an invoice key, not a stock-in document number.
            Assert.StartsWith("[InvoiceHeader.Oid]", previewed.Single())
            Assert.True(closed)
        End Using
    End Sub

    <Fact>
    Public Sub CreditNoteIntoAStorageNotYetHoldingItsProductsPutsThemThereFree()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The returned storage is not needed here, so Nothing is passed for the ByRef
            ' argument.
            Dim invoice = FinalInvoice(os, Nothing)
            ' A storage that has never held the products, with no balance rows for them yet.
            Dim other = os.CreateObject(Of Storage)()
            other.ShortName = NewName()
            other.NumberGeneratorIn = Generator(os, "SI" & other.ShortName)
            os.CommitChanges()
            Dim window = SavedCreditNote(app, invoice, other)
            AddedBackOneOfEachRow(CType(window.View, DetailView))
            Press(Of InvoiceCreditNote_VC)(window, "aInvoiceCreditNoteHeader_Finalize")
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                ' Finalizing into it creates a balance row per product with the 1 given back free.
                ' Both values are 1, so the read order does not matter.
                Assert.Equal({1.0, 1.0}, New XPCollection(Of StorageComputed)(check.Session, CriteriaOperator.Parse("Storage.Oid=?", other.Oid)).Select(Function(c) c.QTTFree).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceRowPrint_PreviewsTheRowsOfAFinalInvoice()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim invoice = FinalInvoice(os, Nothing)
            invoice.InvoiceType.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "Invoice " & invoice.DocumentNumber}
            os.CommitChanges()
            ' The invoice's first row, selected in the invoice rows list, is what the row print
            ' action previews.
            Dim window = Selected(app, "InvoiceRows_ListView", invoice.InvoiceRows(0))
            Dim previewed = Previews(window)
            Press(Of InvoiceRowVC)(window, "aInvoiceRowPrint")
            Assert.Empty(dialogs.Messages)
            ' The preview criterion names the invoice by its document number.
            Assert.Contains(invoice.DocumentNumber, previewed.Single())
        End Using
    End Sub

    <Fact>
    Public Sub OfferRowKeepsItsTypedPriceOverItsProductsListPriceWhenReadAgain()
        ' This test only needs an updated database, not a logged-on application, since it presses
        ' no actions.
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim product = os.CreateObject(Of Products)()
            product.ShortName = NewName()
            product.ListPriceOutHUF = 900
            Dim row = os.CreateObject(Of OfferOutRows)()
            ' Choosing the product copies its outgoing list price into the row.
            row.Product = product
            Assert.Equal(900.0, row.ListPriceHUF)
            ' A price typed afterwards replaces the copied one on this row only.
            row.ListPriceHUF = 1000
            os.CommitChanges()
            Using check = TestDatabase.NewObjectSpace(app)
                ' Reloaded in another object space, the row still holds 1000, not the product's
                ' 900.
                Assert.Equal(1000.0, check.GetObjectByKey(Of OfferOutRows)(row.Oid).ListPriceHUF)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OrderOutChain_TwoRowsOrderedAndPartlyReceivedOnADeliveryNoteInRaiseTheStock()
        Using app = LoggedOnApplication()
            Dim name As String = NewName()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' HUF is looked up rather than created, so the database must already hold a currency
            ' with that short name.
            Dim huf = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            Dim supplier = os.CreateObject(Of CustomersOrder)()
            supplier.FullName = name
            Dim documents = os.CreateObject(Of CustomersOrderDocuments)()
            documents.CustomersOrder = supplier
            ' The supplier's document settings hold the generator the finalized order numbers
            ' from, hence 0001 below.
            documents.NumberGenerator = Generator(os, "OO" & name)
            documents.CurrencyName = huf
            Dim noteType = os.CreateObject(Of DeliveryNoteInType)()
            noteType.ShortName = name
            noteType.NumberGenerator = Generator(os, "DI" & name)
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = name
            storage.NumberGeneratorIn = Generator(os, "SI" & name)
            storage.ReportIn = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "In " & name}
            Dim input = os.CreateObject(Of StorageMoveType)()
            input.Storage = storage
            ' A normal-input move type on the storage, passed to the finalize-into-storage step at
            ' the end.
            input.MoveType = eMoveType.NormalInput
            Dim group = os.CreateObject(Of ProductsGroups)()
            group.Name = name
            ' The product group is given a parent group as well.
            group.Parent = os.CreateObject(Of ProductsGroups)()
            group.Parent.Name = "P" & name
            Dim piece = os.CreateObject(Of Units)()
            piece.ShortName = "db"
            Dim vat = os.CreateObject(Of VAT)()
            vat.ShortName = name
            vat.KeyValue = 0.27
            Dim order = os.CreateObject(Of OrderOutHeader)()
            order.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            order.CustomersOrder = supplier
            order.CustomersOrderDocuments = documents
            order.Contacts = os.CreateObject(Of Contacts)()
            order.Contacts.LastName = name
            order.Contacts.Customers = supplier
            order.CurrencyName = huf
            Dim products As New List(Of Products)
            For i = 1 To 2
                Dim product = os.CreateObject(Of Products)()
                product.ShortName = name & i
                product.ProductNumber = name & i
                product.Units = piece
                product.ProductGroups = group
                product.VAT = vat
                products.Add(product)
                ' The storage has held the products before: their balance rows stand.
                Dim balance = os.CreateObject(Of StorageComputed)()
                balance.Storage = storage
                balance.Products = product
            Next
            os.CommitChanges()
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim orderView = app.CreateDetailView(os, "OrderOutHeader_DetailView", True, order)
            window.SetView(orderView)
            ' Its editors, as the window shows them: adding a row puts the focus back on the product editor.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(orderView, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' A product alone, without quantity and price, is not accepted as a row: pressing
            ' throws.
            order.row_Products = products(0)
            Assert.ThrowsAny(Of Exception)(Sub() Press(Of OrderOutVC)(window, "aToTable_OrderOut"))
            ' Two rows typed into the order's entry fields: 10 × 100 and 4 × 250 HUF.
            For Each typed In {Tuple.Create(products(0), 10.0, 100.0), Tuple.Create(products(1), 4.0, 250.0)}
                order.row_Products = typed.Item1
                order.row_QTT = typed.Item2
                order.row_ListPriceHUF = typed.Item3
                ' Each press moves the typed fields into a new order row.
                Press(Of OrderOutVC)(window, "aToTable_OrderOut")
            Next
            Press(Of OrderOutVC)(window, "aFinalizeOrderOut")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim finalized = check.GetObjectByKey(Of OrderOutHeader)(order.Oid)
                Assert.StartsWith("0001", finalized.DocumentNumber)
                ' 10 × 100 + 4 × 250 = 2000 net.
                Assert.Equal(2000.0, finalized.TotalNettoHUF)
            End Using
            ' 6 of the 10 and all 4 arrive on the supplier's delivery note.
            Press(Of OrderOutVC)(Selected(app, "OrderOutHeader_ListView", order), "aGenerateDeliveryNoteIn_From_OrderOut",
                Sub(v)
                    CType(v.CurrentObject, DeliveryNoteInFromOrderOutRowsHeader).DeliveryNoteInType = v.ObjectSpace.GetObject(noteType)
                    Dim rows = CType(CType(v, DetailView).FindItem("DeliveryNoteInFromOrderOutRowsRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
                    Dim choices = rows.CollectionSource.List.Cast(Of DeliveryNoteInFromOrderOutRowsRows)().ToList()
                    ' The row offering 10 is the first product's; lowering it to 6 receives only
                    ' part of it, while the row of 4 is received in full.
                    choices.Single(Function(r) r.QTT_Process = 10).QTT_Process = 6
                    ' Only selected popup rows go onto the delivery note, so both are selected.
                    rows.SetSelection(choices)
                End Sub)
            Dim noteSpace = TestDatabase.NewObjectSpace(app)
            ' The note is found by its delivery note type, created only in this test, so the
            ' lookup finds at most this note.
            Dim note = noteSpace.FindObject(Of DeliveryNoteInHeader)(CriteriaOperator.Parse("DeliveryNoteInType.Oid=?", noteType.Oid))
            Assert.Equal({4.0, 6.0}, note.DeliveryNoteInrows.Cast(Of DeliveryNoteInRows)().Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
            ' The supplier's own document number is set and committed before the note is
            ' finalized.
            note.DocumentNumberIn = "SUP-" & name
            noteSpace.CommitChanges()
            Dim noteWindow = app.CreateWindow(TemplateContext.View, Nothing, False)
            noteWindow.SetView(app.CreateDetailView(noteSpace, "DeliveryNoteInHeader_DetailView", True, note))
            ' With the balance rows there, receiving 6 and 4 leaves 4 and 6 free.
            Assert.Equal({4.0, 6.0}, FinalizedIntoStorage(app, noteWindow, storage, input))
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                ' A finalized delivery note is no longer editable.
                Assert.False(check.GetObjectByKey(Of DeliveryNoteInHeader)(note.Oid).IsEditable)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AdvanceProformaPopupWithoutACustomerIsRefusedByItsSaveRules()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            TestDatabase.Previews(window)
            ' The proforma-advance list is reached as navigation would open it, so its controllers
            ' are active on the window.
            window.SetView(StorageChainTests.Navigated(app, "InvoiceHeader_ListView_Proforma_Advanced"))
            Dim name As String = NewName()
            ' The popup is filled with an amount and a description but no customer, so saving its
            ' result fails and the press throws.
            Assert.ThrowsAny(Of Exception)(Sub() Press(Of InvoiceVC)(window, "aCreateInvoice_Advance_Proforma",
                Sub(v)
                    CType(v.CurrentObject, InvoiceAdvancePopup).AmountHUF = 12700
                    CType(v.CurrentObject, InvoiceAdvancePopup).Description = name
                End Sub))
            Using check = TestDatabase.NewObjectSpace(app)
                ' The unique description proves no invoice was saved by the refused popup.
                Assert.Null(check.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("Description=?", name)))
            End Using
        End Using
    End Sub

    ''' <summary>An advance proforma of 50 EUR net at 400 finalized for 127 EUR gross at 27% VAT: its row is 100 EUR and 40000 HUF net.</summary>
    <Fact>
    Public Sub AdvanceProformaFinalizedForAnotherForeignAmountTakesItsHUFPriceAtTheInvoiceRate()
        Using app = LoggedOnApplication()
            Dim name As String = NewName()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim invoice = os.CreateObject(Of InvoiceHeader)()
            invoice.Description = name
            invoice.IsProforma = True
            invoice.IsEditable = False
            invoice.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='EUR'"))
            ' At rate 400, the 50 EUR row's HUF price is 50 × 400 = 20000.
            invoice.CurrencyRate = 400
            invoice.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            invoice.Customers = os.CreateObject(Of Customers)()
            invoice.PaymentOption = os.CreateObject(Of PaymentOption)()
            invoice.PaymentOption.PayMode = ePayMode.InCash
            invoice.InvoiceType = os.CreateObject(Of InvoiceType)()
            ' An advance-payment invoice type, required for the proforma to be finalized as an
            ' advance.
            invoice.InvoiceType.InvoiceTypeBase = eInvoiceTypeBase.eAdvancePayment
            invoice.InvoiceType.NumberGenerator = Generator(os, "AD" & name)
            Dim row = os.CreateObject(Of InvoiceRows)()
            row.InvoiceHeader = invoice
            row.QTT = 1
            row.ShortName = "Előleg"
            row.Units = os.CreateObject(Of Units)()
            row.VAT = os.CreateObject(Of VAT)()
            row.VAT.KeyValue = 0.27
            row.ListPriceDEV = 50
            row.ListPriceHUF = 20000
            os.CommitChanges()
            ' The proforma is selected in the advance proforma list, where the finalize-advance
            ' action works.
            Dim window = Selected(app, "InvoiceHeader_ListView_Proforma_Advanced", invoice)
            TestDatabase.Previews(window)
            Press(Of InvoiceVC)(window, "aFinalizeInvoiceAdvance", Sub(v)
                                                                       CType(v.CurrentObject, InvoiceAdvancePopup).DateExecution = Date.Today
                                                                       ' 127 EUR gross at 27% is 127 / 1.27 = 100 EUR net,
                                                                       ' and at the invoice rate of 400 that is 40000 HUF.
                                                                       CType(v.CurrentObject, InvoiceAdvancePopup).AmountDEV = 127
                                                                   End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim finalized = check.GetObjectByKey(Of InvoiceRows)(row.Oid)
                Assert.False(finalized.InvoiceHeader.IsProforma)
                ' The row takes the new net amount in both currencies instead of the proforma's 50
                ' EUR and 20000 HUF.
                Assert.Equal({100.0, 40000.0}, {finalized.ListPriceDEV, finalized.ListPriceHUF})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DeliveredOrderRowInvoicedFromTheDeliveredRowsListBecomesAProformaOfTheQuantityTyped()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            TestDatabase.Previews(window)
            ' Builds an order row already delivered, with the storage chain behind it.
            Dim row = StorageChainTests.DeliveredOrderRow(app, window)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' the order company's one invoice type of normal invoices is the one the popup offers
            Dim invoiceType = os.CreateObject(Of InvoiceType)()
            ' An invoice type of the order's issuing company with a normal-invoice base is the one
            ' the popup offers.
            invoiceType.CustomersFrom = os.GetObject(row.OrderInHeader.CustomersFrom)
            invoiceType.InvoiceTypeBase = eInvoiceTypeBase.eNormalInvoice
            ' The customer's payment option, the product's VAT and a bank record are created for
            ' the invoice popup to fill from.
            os.GetObject(row.OrderInHeader.Customers).PaymentOption = os.CreateObject(Of PaymentOption)()
            os.GetObject(row.Products).VAT = os.CreateObject(Of VAT)()
            Dim bank = os.CreateObject(Of BankInformation)()
            os.CommitChanges()
            Dim rows = StorageChainTests.Navigated(app, "DeliveryNoteOutRows_ListView_Invoice")
            window.SetView(rows)
            ' The delivered row is found by following its storage chain back to the order row;
            ' rows whose chain has no order row are skipped.
            Dim delivered = rows.CollectionSource.List.Cast(Of DeliveryNoteOutRows)().Single(Function(r) r.StorageOutRowsInRows.StorageOutRows.OrderInRows IsNot Nothing AndAlso r.StorageOutRowsInRows.StorageOutRows.OrderInRows.Oid = row.Oid)
            ' QTT_Will sets how many of the delivered pieces to invoice; 2 here.
            delivered.QTT_Will = 2
            rows.SetSelection({delivered})
            ' The popup is accepted with the bank chosen; the invoice is made from the selected
            ' delivered row.
            Press(Of DeliveryNoteOutVC)(window, "aCreate_InvoiceFromStorageORIR", Sub(v) CType(v.CurrentObject, ORI_Invoice_Popup).BankInformation = v.ObjectSpace.GetObject(bank))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim invoiced = check.FindObject(Of InvoiceRows)(CriteriaOperator.Parse("OrderInRows.Oid=?", row.Oid))
                Assert.Equal(2.0, invoiced.QTT)
                ' The result is a proforma on the invoice type created above, with the typed
                ' quantity 2.
                Assert.True(invoiced.InvoiceHeader.IsProforma)
                Assert.Equal(invoiceType.Oid, invoiced.InvoiceHeader.InvoiceType.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub QuantityTypedInTheInvoiceListAndSavedIsInvoicedByTheOrdersCreateInvoice()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            TestDatabase.Previews(window)
            Dim row = StorageChainTests.DeliveredOrderRow(app, window)
            Dim rows = StorageChainTests.Navigated(app, "DeliveryNoteOutRows_ListView_Invoice")
            window.SetView(rows)
            ' The quantity is typed straight into the list, without selection, and saved below.
            rows.CollectionSource.List.Cast(Of DeliveryNoteOutRows)().Single(Function(r) r.StorageOutRowsInRows.StorageOutRows.OrderInRows IsNot Nothing AndAlso r.StorageOutRowsInRows.StorageOutRows.OrderInRows.Oid = row.Oid).QTT_Will = 2
            ' A Windows frame template over the window exposes the toolbar's visible actions, so
            ' the Save action is found by id as a user would see it.
            Dim toolbar As New DevExpress.ExpressApp.Win.FrameTemplate(CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy), window, False)
            CType(toolbar.VisibleActions().Single(Function(a) a.Id = "Save"), SimpleAction).DoExecute()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim invoiceType = os.CreateObject(Of InvoiceType)()
            Dim cash = os.CreateObject(Of PaymentOption)()
            cash.PayMode = ePayMode.InCash
            ' The order gets a shipment option and the product a VAT before invoicing from the
            ' order.
            os.GetObject(row.OrderInHeader).ShipmentOption = os.CreateObject(Of ShipmentOption)()
            os.GetObject(row.Products).VAT = os.CreateObject(Of VAT)()
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, os.GetObject(row.OrderInHeader)))
            ' The order's create-invoice popup is accepted with the invoice type and cash payment.
            ' It invoices the quantity saved from the list, 2.
            Press(Of OrderInVC)(window, "aORI_Create_Invoice", Sub(v)
                                                                   CType(v.CurrentObject, ORI_Invoice_Popup).InvoiceType = v.ObjectSpace.GetObject(invoiceType)
                                                                   CType(v.CurrentObject, ORI_Invoice_Popup).PaymentOption = v.ObjectSpace.GetObject(cash)
                                                               End Sub)
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(2.0, check.FindObject(Of InvoiceRows)(CriteriaOperator.Parse("OrderInRows.Oid=?", row.Oid)).QTT)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FinalInvoiceOfAnOrderWhoseRowIsAlreadyInvoicedLeavesNoEmptyProforma()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim name As String = NewName()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim order = os.CreateObject(Of OrderInHeader)()
            order.OrderInParameters = os.CreateObject(Of OrderInParameters)()
            order.OrderInParameters.NumberGenerator = Generator(os, "OI" & name)
            order.OrderInParameters.CurrencyName_Invoice = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            order.OrderInParameters.InvoiceType = os.CreateObject(Of InvoiceType)()
            order.OrderInParameters.InvoiceType.NumberGeneratorProforma = Generator(os, "PF" & name)
            order.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            order.Customers = os.CreateObject(Of Customers)()
            Dim cash = os.CreateObject(Of PaymentOption)()
            cash.PayMode = ePayMode.InCash
            ' all 5 ordered are invoiced already, 2 are still typed to process
            Dim row = os.CreateObject(Of OrderInRows)()
            row.OrderInHeader = order
            row.Products = os.CreateObject(Of Products)()
            row.QTT = 5
            row.QTT_Invoiced = 5
            row.QTT_Process = 2
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, order))
            ' Finalizing the order's invoice must create no invoice at all, not even an empty
            ' proforma.
            Press(Of OrderInVC)(window, "aGenerateInvoiceFromOrderInFinal", Sub(v) CType(v.CurrentObject, ORI_Invoice_Popup).PaymentOption = v.ObjectSpace.GetObject(cash))
            Using check = TestDatabase.NewObjectSpace(app)
                ' No invoice of the order's invoice type exists afterwards.
                Assert.Null(check.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("InvoiceType.Oid=?", order.OrderInParameters.InvoiceType.Oid)))
            End Using
        End Using
    End Sub

    ''' <summary>An invoice of a customer without an invoice e-mail address is still mailed: the mail opens with its PDF for the user to address (the Win InvoiceVC).</summary>
    <Fact>
    Public Sub AnInvoiceOfACustomerWithoutInvoiceAddressOpensItsMailWithItsPDF()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim invoice = os.CreateObject(Of InvoiceHeader)()
            invoice.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            invoice.DocumentNumber = NewName()
            invoice.InvoiceType = os.CreateObject(Of InvoiceType)()
            ' The invoice type's report is what the PDF is rendered from; it is named after the
            ' invoice's number.
            invoice.InvoiceType.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = invoice.DocumentNumber}
            ' The customer has no invoice e-mail address set.
            invoice.Customers = os.CreateObject(Of Customers)()
            os.CommitChanges()
            ' The Windows module's InvoiceVC is pressed here, since it is the one that writes the
            ' mail file.
            Press(Of AlroNix.Module.Win.InvoiceVC)(Selected(app, "InvoiceHeader_ListView", invoice), "aGeneratePDFandSendDefaultMailClient_Invoice")
            Assert.Empty(dialogs.Messages)
            ' The mail folder comes from the ALRONIX_OUTLOOK_DIR environment variable, or a folder
            ' under the temp path when it is unset.
            Dim outlook = If(Environment.GetEnvironmentVariable("ALRONIX_OUTLOOK_DIR"), IO.Path.Combine(IO.Path.GetTempPath(), "AlroNixOutlook"))
            ' Some .eml file in that folder must mention the attachment named after the invoice's
            ' number with .pdf.
            Assert.Contains(IO.Directory.GetFiles(outlook, "*.eml"), Function(f) IO.File.ReadAllText(f).Contains(invoice.DocumentNumber & ".pdf"))
        End Using
    End Sub
End Class
