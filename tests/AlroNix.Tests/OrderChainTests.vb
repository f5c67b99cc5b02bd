' Runs order-out and order-in cases through the program's own controllers and views. Each test
' builds its documents' customers, generators, currency and products in one object space, then
' reads results back through a fresh object space so that only committed data counts. Refusals
' collect in the shared dialog closer's Messages, which the constructor empties so each test sees
' only its own. Exceptions thrown by pressed actions are added to the same list. NewOrderIn and
' StoredRow build order-in headers and committed rows, and FinderRows reaches the WinForms grid
' rows behind a detail view's nested list.
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module
Imports Sales = AlroNix.Tests.SalesChainTests

''' <summary>
''' The order out's refusals through the program's own controllers, as its buttons run them: a row
''' refused for its zero quantity and a delivery note in refused for more than was ordered leave
''' nothing behind that the next add or run would commit; the note's products, of a product group
''' at the top of the tree, are then finalized into the storage.
''' An order in's products picked with their quantities in its product finder become its rows; a row to
''' issue beyond its ordered quantity is refused with its row number and quantities; a new order in's
''' rows tab is made once its Save numbers it; a quantity to process typed in an editable order in's rows grid
''' is stored at once.
''' </summary>
Public Class OrderChainTests
    ''' <summary>
    ''' The dialog closer comes from TestDatabase and is not created per test, so its Messages can
    ''' carry over between tests.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    ''' <summary>
    ''' xUnit creates a new instance for each test, so clearing here empties the messages before
    ''' every test.
    ''' </summary>
    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    <Fact>
    Public Sub OrderOut_RefusedRowAndRefusedNoteLeaveNothingBehindAndTheNoteIsStored()
        Using app = LoggedOnApplication()
            Dim name As String = Sales.NewName()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim supplier = os.CreateObject(Of CustomersOrder)()
            supplier.FullName = name
            Dim order = os.CreateObject(Of OrderOutHeader)()
            order.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            order.CustomersOrder = supplier
            order.CustomersOrderDocuments = os.CreateObject(Of CustomersOrderDocuments)()
            order.CustomersOrderDocuments.CustomersOrder = supplier
            order.CustomersOrderDocuments.NumberGenerator = Generator(os, "OO" & name)
            order.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            order.Contacts = os.CreateObject(Of Contacts)()
            order.Contacts.Customers = supplier
            ' Dated three days back, so the later check can show that generating the delivery note
            ' kept this creation date.
            order.DateCreated = Today.AddDays(-3)
            Dim noteType = os.CreateObject(Of DeliveryNoteInType)()
            noteType.NumberGenerator = Generator(os, "DI" & name)
            noteType.IsPrice = False
            Dim storage = os.CreateObject(Of Storage)()
            storage.NumberGeneratorIn = Generator(os, "SI" & name)
            storage.ReportIn = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "In " & name}
            Dim input = os.CreateObject(Of StorageMoveType)()
            input.Storage = storage
            ' An input move type for the storage, passed to the finalizing helper at the end.
            input.MoveType = eMoveType.NormalInput
            ' A group at the top of the product group tree, as the Products Groups list makes it.
            Dim group = os.CreateObject(Of ProductsGroups)()
            ' Two products priced 150 and 45 in HUF. Each ShortName is the run's name followed by
            ' its index, 0 or 1.
            Dim products = {150.0, 45.0}.Select(
                Function(price, i)
                    Dim p = os.CreateObject(Of Products)()
                    p.ShortName = name & i
                    p.ProductGroups = group
                    p.Units = os.CreateObject(Of Units)()
                    p.VAT = os.CreateObject(Of VAT)()
                    p.ListPriceInHUF = price
                    Return p
                End Function).ToArray()
            os.CommitChanges()
            Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim orderView = app.CreateDetailView(os, "OrderOutHeader_DetailView", True, order)
            window.SetView(orderView)
            ' Creating the controls runs the form's layout as showing the window would, before the
            ' row fields are typed.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(orderView, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' Three typed rows: product 0 with quantity 0, which is refused; product 0 with 10;
            ' and product 1 with 4.
            For Each typed In {Tuple.Create(products(0), 0.0), Tuple.Create(products(0), 10.0), Tuple.Create(products(1), 4.0)}
                order.row_Products = typed.Item1
                order.row_QTT = typed.Item2
                order.row_ListPriceHUF = typed.Item1.ListPriceInHUF
                ' A refusal may surface as an exception rather than a dialog. Its message goes to
                ' the same list, so the check below covers both ways.
                Try
                    Sales.Press(Of OrderOutVC)(window, "aToTable_OrderOut")
                Catch ex As Exception
                    dialogs.Messages.Add(ex.Message)
                End Try
            Next
            Assert.Contains(dialogs.Messages, Function(m) m.Contains("nulla"))
            ' Finalizing must commit only the two accepted rows; a leftover row from the refused
            ' zero would show up among the quantities.
            Sales.Press(Of OrderOutVC)(window, "aFinalizeOrderOut")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim finalized = check.GetObjectByKey(Of OrderOutHeader)(order.Oid)
                Assert.Equal({4.0, 10.0}, finalized.OrderOutRows.Cast(Of OrderOutRows)().Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
                ' 10 × 150 + 4 × 45 = 1500 + 180 = 1680.
                Assert.Equal(1680.0, finalized.TotalNettoHUF)
            End Using
            ' The supplier's note: first 12 of the 10 ordered (refused), then 6 of them and all 4.
            Dim list = Sales.Selected(app, "OrderOutHeader_ListView", order)
            ' The first run asks for 12 of the 10 ordered and is refused; the second run asks for
            ' 6.
            For Each received In {12.0, 6.0}
                Sales.Press(Of OrderOutVC)(list, "aGenerateDeliveryNoteIn_From_OrderOut",
                    Sub(v)
                        ' The note type is brought into the popup's object space before it is
                        ' assigned to the popup's header.
                        CType(v.CurrentObject, DeliveryNoteInFromOrderOutRowsHeader).DeliveryNoteInType = v.ObjectSpace.GetObject(noteType)
                        Dim rows = CType(CType(v, DetailView).FindItem("DeliveryNoteInFromOrderOutRowsRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
                        Dim choices = rows.CollectionSource.List.Cast(Of DeliveryNoteInFromOrderOutRowsRows)().ToList()
                        ' The choice offered with 10 to process is the ordered 10. Single needs it
                        ' offered at 10 again on the second run, after the refused first run.
                        choices.Single(Function(r) r.QTT_Process = 10).QTT_Process = received
                        ' Selecting every choice also sends product 1's row at its offered 4.
                        rows.SetSelection(choices)
                    End Sub)
            Next
            Assert.Contains(dialogs.Messages, Function(m) m.Contains("Nem volt ennyi megrendelve"))
            Dim noteSpace = TestDatabase.NewObjectSpace(app)
            Assert.Equal(Today.AddDays(-3), noteSpace.GetObjectByKey(Of OrderOutHeader)(order.Oid).DateCreated)
            ' The note type exists only in this test, so Single shows that the refused run created
            ' no note and the accepted run created exactly one.
            Dim note = New XPCollection(Of DeliveryNoteInHeader)(noteSpace.Session, CriteriaOperator.Parse("DeliveryNoteInType.Oid=?", noteType.Oid)).Single()
            ' The note holds the accepted 6 and the 4, sorted, with nothing of the refused 12.
            Assert.Equal({4.0, 6.0}, note.DeliveryNoteInrows.Cast(Of DeliveryNoteInRows)().Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
            ' The supplier's document number is set and committed before finalizing.
            note.DocumentNumberIn = "SUP-" & name
            noteSpace.CommitChanges()
            Dim noteWindow = app.CreateWindow(TemplateContext.View, Nothing, False)
            noteWindow.SetView(app.CreateDetailView(noteSpace, "DeliveryNoteInHeader_DetailView", True, note))
            ' The helper's result must be the note's quantities, 4 and 6, once the note is
            ' finalized into the storage through the input move type.
            Assert.Equal({4.0, 6.0}, Sales.FinalizedIntoStorage(app, noteWindow, storage, input))
        End Using
    End Sub

    <Fact>
    Public Sub OrderInToDispose_ALineSetToAnOrderOutGetsItsProductsForintAndForeignListPrices()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' A committed order-in row with quantity 3 and nothing to process.
            Dim row = StoredRow(os, 3, 0)
            row.Products.ListPriceInHUF = 400
            ' The product's foreign price is 1 and its HUF price is 400.
            row.Products.ListPriceInDEV = 1
            row.Products.ShortName = Sales.NewName()
            row.Products.ProductNumber = row.Products.ShortName
            Dim line = os.CreateObject(Of OrderInTo)()
            line.OrderInRows = row
            ' Two of the row's three go to the order out.
            line.QTT_To = 2
            Dim order = os.CreateObject(Of OrderOutHeader)()
            ' The order out shares the order in's CustomersFrom.
            order.CustomersFrom = row.OrderInHeader.CustomersFrom
            order.IsEditable = True
            order.DocumentNumber = Sales.NewName()
            Dim dispose = os.CreateObject(Of OrderInToDispose)()
            dispose.CustomersFrom = row.OrderInHeader.CustomersFrom
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "OrderInToDispose_DetailView", True, dispose)
            Dim window = Show(app, view)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim lines = CType(view.FindItem("OrderInTo"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' The line is found by Oid among the nested list's own objects and selected there.
            lines.SetSelection({lines.CollectionSource.List.Cast(Of OrderInTo)().Single(Function(l) l.Oid = line.Oid)})
            ' The popup's list works in its own object space, so the order is fetched into it
            ' before it is selected.
            AcceptPopup(Of OrderInToDisposeVC)(app, window, "aOrderToSetCustomerOrder", Sub(v) CType(v, DevExpress.ExpressApp.ListView).SetSelection({v.ObjectSpace.GetObject(order)}))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim made = check.GetObjectByKey(Of OrderInTo)(line.Oid).OrderOutRows
                ' DEV price 1 and HUF price 400 come from the product, and the sum 2 × 400 = 800
                ' comes from QTT_To.
                Assert.Equal({1.0, 400.0, 800.0}, {made.ListPriceDEV, made.ListPriceHUF, made.SumPriceHUF})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OrderIn_TwoProductsPickedInTheFinderWithTheirQuantitiesBecomeTheOrdersRows()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name As String = Sales.NewName()
            Dim order = NewOrderIn(os, name)
            Dim vat = os.CreateObject(Of VAT)()
            ' A 27 percent VAT shared by both products.
            vat.KeyValue = 0.27
            For Each price In {100.0, 250.0}
                Dim p = os.CreateObject(Of Products)()
                p.ProductNumber = name & price
                p.ShortName = "Part" & price
                p.VAT = vat
                p.ListPriceOutHUF = price
                Dim stock = os.CreateObject(Of StorageComputed)()
                stock.Products = p
                ' Free stock is a tenth of the price, 10 for the 100 product and 25 for the 250
                ' one, and the finder must show those figures.
                stock.QTTFree = price / 10
            Next
            os.CommitChanges()
            Dim orderView = app.CreateDetailView(os, "OrderInHeader_DetailView", True, order)
            Dim window = Show(app, orderView)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(orderView, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' The list starts empty (007 ProductFinderVC) until the filter row narrows it, here to the two products' numbers; their names and stock shown, both picked, their quantities typed.
            Sales.Press(Of OrderInVC)(window, "aProductFinder",
                Sub(v)
                    ' The finder's own detail view gets its controls so that its nested grids
                    ' exist.
                    DevExpress.ExpressApp.Win.WinViews.CreateViewControl(v, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
                    ' The filter matches both products, whose numbers are the run's name followed
                    ' by the price.
                    Dim choices = FinderRows(v, "ProductSelect", "StartsWith([Products.ProductNumber], '" & name & "')")
                    Assert.Equal({"Part100 10", "Part250 25"}, choices.Select(Function(r) r.Cells("Products.ShortName").Value & " " & r.Cells("StorageComputed.QTTFree").Value).OrderBy(Function(n) n).ToArray())
                    choices.ForEach(Sub(r) r.Selected = True)
                    ' Moves the picked rows to the selected list. Quantities 3 and 5 are then
                    ' typed into the QTT cells of those rows, found by their ShortName.
                    Sales.Press(Of ProductFinderVC)(v.Frame, "aToTableProductFinder")
                    For Each typed In {Tuple.Create("Part100", 3.0), Tuple.Create("Part250", 5.0)}
                        FinderRows(v, "ProductSelected").Single(Function(r) CType(r.Tag, ProductSelected).Products.ShortName = typed.Item1).Cells("QTT").Value = typed.Item2
                    Next
                End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                ' Read through a new object space, the order must hold one row per product with
                ' the typed quantity.
                Assert.Equal({"Part100 3", "Part250 5"}, check.GetObjectByKey(Of OrderInHeader)(order.Oid).OrderInRows.Cast(Of OrderInRows)().Select(Function(r) r.Products.ShortName & " " & r.QTT).OrderBy(Function(t) t).ToArray())
            End Using
            ' Starts at -1 so a failing check shows whether the callback ran at all. A second
            ' finder opening must start with an empty selected list.
            Dim left As Integer = -1
            Sales.Press(Of OrderInVC)(window, "aProductFinder", Sub(v) left = CType(CType(v, DetailView).FindItem("ProductSelected"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.CollectionSource.List.Count)
            Assert.Equal(0, left)
        End Using
    End Sub

    <Fact>
    Public Sub OrderIn_ARowMovedToAnotherFundingSheetIsCountedOnTheNewSheetOnly()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Two funding sheets of 1000 each. Each has its own header and parameters with its own
            ' generator.
            Dim sheets = {1, 2}.Select(Function(n) New APCSheetByProducts(os.Session) With {.FundingAmountHUF = 1000, .APCSheetHeader = New APCSheetHeader(os.Session) With {.APCParameters = New APCParameters(os.Session) With {.NumberGenerator = Generator(os, "AP" & Sales.NewName())}}}).ToArray()
            Dim row = os.CreateObject(Of OrderInRows)()
            row.OrderInHeader = NewOrderIn(os, Sales.NewName())
            row.Products = os.CreateObject(Of Products)()
            row.QTT = 2
            row.ListPriceHUF = 100
            row.APCSheetByProducts = sheets(0)
            os.CommitChanges()
            ' Committed first on sheet 0, then moved to sheet 1 by a second commit.
            row.APCSheetByProducts = sheets(1)
            os.CommitChanges()
            Using check = TestDatabase.NewObjectSpace(app)
                ' 2 × 100 = 200 is counted on the new sheet only, and the old sheet's used amount
                ' falls back to 0.
                Assert.Equal({0.0, 200.0}, sheets.Select(Function(f) check.GetObjectByKey(Of APCSheetByProducts)(f.Oid).FundingAmountUsedHUF).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OrderIn_RecalculatedWithoutVATForAnEUBuyerSumsUpTheRowsVATNotTheProducts()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Makes sure a default VAT for EU buyers without VAT exists, creating one only if none
            ' is found. Its KeyValue sets the expected amount.
            If os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForExternalEUNoVAT=True")) Is Nothing Then os.CreateObject(Of VAT)().DefaultForExternalEUNoVAT = True
            os.CommitChanges()
            Dim row = os.CreateObject(Of OrderInRows)()
            row.OrderInHeader = NewOrderIn(os, Sales.NewName())
            ' The export mode selects the EU no-VAT case for this order.
            row.OrderInHeader.OrderInParameters.ExportMode = eExportMode.eExternalEUNoVAT
            row.Products = os.CreateObject(Of Products)()
            row.Products.VAT = os.CreateObject(Of VAT)()
            ' The product's 27 percent must not appear in the recalculated result.
            row.Products.VAT.KeyValue = 0.27
            row.QTT = 2
            row.ListPriceHUF = 500
            os.CommitChanges()
            Dim window = Show(app, app.CreateDetailView(os, "OrderInHeader_DetailView", True, row.OrderInHeader))
            Sales.Press(Of OrderInVC)(window, "aRecalculateOrder")
            ' 2 × 500 = 1000 net, times one plus the default EU no-VAT KeyValue. The product's VAT
            ' would instead give 1270.
            Dim expected = 1000 * (1 + os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForExternalEUNoVAT=True")).KeyValue)
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal({expected}, check.GetObjectByKey(Of OrderInHeader)(row.OrderInHeader.Oid).OrderInHeaderVAT.Cast(Of OrderInHeaderVAT)().Select(Function(v) v.AmountBruttoHUF).ToArray())
            End Using
        End Using
    End Sub

    ''' <summary>A new order in of a new customer, numbered by its own generator, in HUF.</summary>
    Private Shared Function NewOrderIn(ByVal os As XPObjectSpace, ByVal name As String) As OrderInHeader
        ' Everything is created uncommitted in os, and callers commit. The invoice currency is the
        ' same HUF record as the order's currency.
        Dim order = os.CreateObject(Of OrderInHeader)()
        order.OrderInParameters = os.CreateObject(Of OrderInParameters)()
        order.OrderInParameters.NumberGenerator = Generator(os, "OI" & name)
        order.OrderInParameters.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        order.OrderInParameters.CurrencyName_Invoice = order.OrderInParameters.CurrencyName
        order.CustomersFrom = os.CreateObject(Of CustomersFrom)()
        order.Customers = os.CreateObject(Of Customers)()
        order.Contacts = os.CreateObject(Of Contacts)()
        Return order
    End Function

    ''' <summary>A stored row of a new product in a new order in, with its quantity and quantity to process.</summary>
    Private Shared Function StoredRow(ByVal os As XPObjectSpace, ByVal qtt As Double, ByVal process As Double) As OrderInRows
        ' Commits os, including anything else pending in it, so the row and its new order exist
        ' before a view is opened on them.
        Dim row = os.CreateObject(Of OrderInRows)()
        row.OrderInHeader = NewOrderIn(os, Sales.NewName())
        row.Products = os.CreateObject(Of Products)()
        row.Products.VAT = os.CreateObject(Of VAT)()
        row.QTT = qtt
        row.QTT_Process = process
        os.CommitChanges()
        Return row
    End Function

    <Fact>
    Public Sub OrderIn_ARowToIssueBeyondItsOrderedQuantityIsRefusedNamingTheRowAndItsQuantities()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Quantity 3 with 5 to process makes the row exceed its order by 2.
            Dim row = StoredRow(os, 3, 5)
            Dim window = Show(app, app.CreateDetailView(os, "OrderInHeader_DetailView", True, row.OrderInHeader))
            ' Accepting the popup runs the issue, which must refuse the row.
            AcceptPopup(Of OrderInVC)(app, window, "aOrderInStorageOutDeliveryNoteOutInvoice")
            ' The message holds the row's RowIndex, the quantity to process, 5, and the row's
            ' quantity, 3.
            Assert.Contains(String.Format("A(z) {0}. sorban túl sok a mennyiség: 5, a sor mennyisége 3!", row.RowIndex), dialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub OrderIn_RowsTabOfANewOrderIsMadeOnceTheSaveNumbersIt()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim parameters = os.CreateObject(Of OrderInParameters)()
            parameters.NumberGenerator = Generator(os, "OI" & Sales.NewName())
            parameters.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            Dim contact = os.CreateObject(Of Contacts)()
            contact.Customers = os.CreateObject(Of Customers)()
            Dim company = os.CreateObject(Of CustomersFrom)()
            os.CommitChanges()
            Dim order = os.CreateObject(Of OrderInHeader)()
            Dim window = Show(app, app.CreateDetailView(os, "OrderInHeader_DetailView", True, order))
            ' The frame template builds the window's controls, so the layout decides which items
            ' get a control.
            Using form As New DevExpress.ExpressApp.Win.FrameTemplate(CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy), window, False)
                Dim others = CType(window.View, DetailView).FindItem("OrderInRowsOther")
                ' Before saving, the new order's rows tab has no control.
                Assert.Null(others.Control)
                order.OrderInParameters = parameters
                order.CustomersFrom = company
                order.Customers = contact.Customers
                order.Contacts = contact
                ' Saving must give the order a DocumentNumber, after which the rows tab's control
                ' exists as a FrameTemplate.
                window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
                Assert.False(String.IsNullOrEmpty(order.DocumentNumber))
                Assert.IsType(Of DevExpress.ExpressApp.Win.FrameTemplate)(others.Control)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OrderIn_ProcessQuantityTypedInTheRowsGridOfAnEditableOrderIsStoredAtOnce()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim row = StoredRow(os, 3, 0)
            Dim orderView = app.CreateDetailView(os, "OrderInHeader_DetailView", True, row.OrderInHeader)
            Show(app, orderView)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(orderView, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' 007 OrderInRowsOtherVC commits the typed QTT_Process while the order is editable.
            Dim cell = FinderRows(orderView, "OrderInRows").Single().Cells("QTT_Process")
            ' The QTT_Process cell must be writable in the grid.
            Assert.False(cell.ReadOnly)
            ' Setting the cell goes through the grid's editing, and no save is pressed. The fresh
            ' object space sees 2 only if the value was committed at once.
            cell.Value = 2.0
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(2.0, check.GetObjectByKey(Of OrderInRows)(row.Oid).QTT_Process)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OrderIn_PricingRecalculatedForAProductItsCustomersPricingDoesNotNameKeepsItsListPrice()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim row = StoredRow(os, 2, 0)
            row.Products.ListPriceOutHUF = 500
            ' A receivables pricing that names no product, so it holds no entry for this one.
            row.OrderInHeader.Customers.Pricing = os.CreateObject(Of Pricing)()
            row.OrderInHeader.Customers.Pricing.ShortName = Sales.NewName()
            row.OrderInHeader.Customers.Pricing.PartnerType = ePartnerType.eReceivables
            os.CommitChanges()
            Dim orderView = app.CreateDetailView(os, "OrderInHeader_DetailView", True, row.OrderInHeader)
            Show(app, orderView)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(orderView, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim rows = CType(orderView.FindItem("OrderInRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' The row is selected in the nested list, whose frame holds the OrderInVC that runs
            ' the recalculation.
            rows.SetSelection({row})
            CType(rows.Frame.GetController(Of OrderInVC)().Actions("aReCalculatePricing_OrderInRows"), DevExpress.ExpressApp.Actions.SimpleAction).DoExecute()
            ' With no pricing entry for it, the row ends with the product's list price of 500.
            Assert.Equal(500.0, row.ListPriceHUF)
        End Using
    End Sub

    ''' <summary>The rows the grid of the finder's nested list of the member shows, after its filter (if given) is set.</summary>
    Private Shared Function FinderRows(ByVal finder As DevExpress.ExpressApp.View, ByVal member As String, Optional ByVal filter As String = Nothing) As List(Of System.Windows.Forms.DataGridViewRow)
        ' The casts need a detail view whose member shows a nested list through a GridListEditor;
        ' any other view or editor throws InvalidCastException.
        Dim grid = CType(CType(CType(finder, DetailView).FindItem(member), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).GridView
        ' Without a filter argument, the grid keeps whatever filter it already has.
        If filter IsNot Nothing Then grid.ActiveFilterString = filter
        ' Rows come from the one DataGridView inside the grid control; Single throws if there is
        ' none or there are several.
        Return grid.GridControl.Controls.OfType(Of System.Windows.Forms.DataGridView)().Single().Rows.Cast(Of System.Windows.Forms.DataGridViewRow)().ToList()
    End Function
End Class
