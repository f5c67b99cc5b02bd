' Runs the program's stock, gantt chart, shelf location, takeover protocol, folder, technology and
' price entry workflows end to end against the test database. Each test builds its data in an
' object space, commits it, puts a view in a window and runs controller actions the way a user
' would. Actions without a dialog go through Run. Actions with a popup go through Accept, whose
' fill callback sets what the user would type before pressing OK. Results are read back through a
' new object space, and the messages gathered by the shared dialog collector are checked where a
' test expects none.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module

''' <summary>
''' The stock charts: the product gantt of a company drawn from its invoiced orders, and the
''' storage date ledger giving the stock of a product at a past date, through the program's own
''' controllers on the views of a window the application makes.
''' </summary>
Public Class StockChainTests
    ''' <summary>
    ''' Comes from TestDatabase, so every test instance uses the same message collector. Tests
    ''' assert on its Messages instead of on a shown dialog.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        ' xUnit creates a new instance for each test, so clearing here drops messages that earlier
        ' tests left in the shared collector.
        dialogs.Messages.Clear()
    End Sub

    Private Shared Sub Run(Of T As Controller)(ByVal window As Frame, ByVal id As String)
        ' The cast throws when the action with this id is not a SimpleAction, for example an
        ' action that opens a popup; those go through Accept.
        CType(window.GetController(Of T)().Actions(id), SimpleAction).DoExecute()
    End Sub

    ''' <summary>Opens the action's popup with OK and Cancel, lets the user fill it and presses OK.</summary>
    Private Shared Sub Accept(Of T As Controller)(ByVal window As Frame, ByVal id As String, ByVal fill As Action(Of View))
        ' The action must be a PopupWindowShowAction. GetPopupWindowParams builds the same view
        ' the user would see in the popup, and SetView below places it in the new window.
        Dim action = CType(window.GetController(Of T)().Actions(id), PopupWindowShowAction)
        ' The same DialogController is given to the popup window and to Accept, so the action
        ' receives the OK press through the controller that belongs to the popup.
        Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
        ' The third argument False makes the popup a window that is not the main window.
        Dim popup = window.Application.CreateWindow(TemplateContext.PopupWindow, {dialog}, False)
        popup.SetView(action.GetPopupWindowParams().View)
        ' fill runs before Accept, so whatever it sets on the popup view, its current object or
        ' its selection is what the action reads when OK is pressed.
        fill(popup.View)
        action.Accept(popup, dialog)
    End Sub

    ''' <summary>An order of two products of a new company's customer, and its invoice of the quantities, dated days ago (final unless told).</summary>
    Private Shared Function InvoicedOrder(ByVal os As XPObjectSpace, ByVal company As CustomersFrom, ByVal products As Products(), ByVal qtts As Double(), ByVal daysAgo As Integer, Optional ByVal final As Boolean = True) As InvoiceHeader
        ' One name is used for the order parameters, their number generator and the customer, so
        ' each call makes objects that no other test shares. Nothing is committed here; the caller
        ' commits together with its other data. products and qtts are paired by index, so qtts
        ' needs at least as many entries as products.
        Dim name As String = NewName("K")
        Dim order = os.CreateObject(Of OrderInHeader)()
        order.OrderInParameters = os.CreateObject(Of OrderInParameters)()
        order.OrderInParameters.ShortName = name
        order.OrderInParameters.NumberGenerator = os.CreateObject(Of NumberGenerator)()
        order.OrderInParameters.NumberGenerator.ShortName = name
        order.Customers = os.CreateObject(Of Customers)()
        order.Customers.FullName = name
        ' The invoice below takes the same date, so its chart bars and ledger rows fall on the day
        ' that is daysAgo days before today.
        order.DateExecution = Today.AddDays(-daysAgo)
        Dim invoice = os.CreateObject(Of InvoiceHeader)()
        invoice.CustomersFrom = company
        invoice.Customers = order.Customers
        ' A final invoice gets the name as its document number and is locked. An editable one has
        ' an empty number, which is the case the gantt test expects to be left off the chart.
        invoice.DocumentNumber = If(final, name, "")
        invoice.IsEditable = Not final
        invoice.DateExecution = order.DateExecution
        ' Each product gets one order row and one invoice row linked to it, both with the same
        ' quantity. For example, two products with {3, 2} give order rows of 3 and 2 and invoice
        ' rows of 3 and 2, all on the one invoice.
        For i = 0 To products.Length - 1
            Dim row = os.CreateObject(Of OrderInRows)()
            row.OrderInHeader = order
            row.Products = products(i)
            row.QTT = qtts(i)
            Dim invoiced = os.CreateObject(Of InvoiceRows)()
            invoiced.InvoiceHeader = invoice
            invoiced.OrderInRows = row
            ' The invoice row copies the product's short name as its own.
            invoiced.ShortName = products(i).ShortName
            invoiced.QTT = qtts(i)
        Next
        Return invoice
    End Function

    Private Shared Function NewName(ByVal prefix As String) As String
        ' The "N" format gives 32 hex digits with no hyphens, and the first nine follow the
        ' prefix, so "K" gives a ten-character name. Hex digits contain no quote, so the order-out
        ' stock test can paste such a name into a criterion string.
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    Private Shared Function NewProducts(ByVal os As XPObjectSpace, ByVal count As Integer) As Products()
        ' All products from one call share this name and differ by a suffix counted from 1. A
        ' count of 2 gives name & "1" and name & "2", each used as both short name and product
        ' number.
        Dim name As String = NewName("P")
        Return Enumerable.Range(1, count).Select(
            Function(i)
                Dim p = os.CreateObject(Of Products)()
                p.ShortName = name & i
                p.ProductNumber = name & i
                Return p
            End Function).ToArray()
    End Function

    Private Shared Sub UpdateDatabase()
        ' The database updater runs through a separate application on the test connection, so the
        ' objects it builds for data already saved (here the gantt chart of a new company) get
        ' stored. The Using block disposes that application afterwards.
        Using updating = AlroNixWindowsFormsApplication.CreateApplication()
            updating.ConnectionString = TestDatabase.ConnectionString
            ' Setup comes after the connection string is set and before the updater is built from
            ' the application.
            updating.Setup()
            Call New DevExpress.ExpressApp.DatabaseUpdater(updating).Update()
        End Using
    End Sub

    <Fact>
    Public Sub GanttChain_ACompanysInvoicedOrderIsDrawnOnItsChartGroupedByCustomerOnceTheUpdateMadeTheChart()
        ' Each test uses a logged-on application and a view window, and both are disposed at the
        ' end of the Using block.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim company = os.CreateObject(Of CustomersFrom)()
            company.FullName = NewName("G")
            Dim products = NewProducts(os, 2)
            ' Two products are invoiced two days ago with quantities 3 and 2 on a final invoice.
            ' The invoice's customer is the one the chart rows are expected under.
            Dim invoice = InvoicedOrder(os, company, products, {3.0, 2.0}, 2)
            ' an invoice still being edited is left off the chart
            InvoicedOrder(os, company, {products(0)}, {7.0}, 1, False)
            os.CommitChanges()
            ' a company made after the update has no chart until the update runs again
            Assert.Null(os.FindObject(Of ProductsGant)(CriteriaOperator.Parse("CustomersFrom.Oid=?", company.Oid)))
            UpdateDatabase()
            ' A new object space is opened after the update to read the chart that the updater
            ' saved.
            Dim chartSpace = TestDatabase.NewObjectSpace(app)
            Dim chart = chartSpace.FindObject(Of ProductsGant)(CriteriaOperator.Parse("CustomersFrom.Oid=?", company.Oid))
            Dim view = app.CreateDetailView(chartSpace, "ProductsGant_DetailView", True, chart)
            window.SetView(view)
            ' The rows are generated through the module's ProductsGant_VC. The drawing below uses
            ' the Windows controller of the same name in the Win namespace.
            Run(Of ProductsGant_VC)(window, "aProductsGant_GerenrateProductsGantRows")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = New XPCollection(Of ProductsGantRows)(check.Session, CriteriaOperator.Parse("ProductsGant.Oid=?", chart.Oid))
                ' The chart's products must be exactly the two invoiced ones. The Oids are
                ' compared sorted, so row order does not matter. Every row must sit under the
                ' final invoice's customer, so the editable invoice, which has a customer of its
                ' own, adds no row.
                Assert.Equal(products.Select(Function(p) p.Oid).OrderBy(Function(o) o), rows.Select(Function(r) r.Products.Oid).OrderBy(Function(o) o))
                Assert.All(rows, Sub(r) Assert.Equal(invoice.Customers.Oid, r.Customers.Oid))
                ' one invoiced and one ordered bar a row, over the invoice's day, captioned with its quantity
                Dim bars = rows.SelectMany(Function(r) r.ProductsGantRowsBar.Cast(Of ProductsGantRowsBar)()).ToList()
                ' Each product should give two bars captioned with its quantity, so the sorted
                ' captions are 2, 2, 3, 3. Exactly two bars are eAccounted. The editable invoice's
                ' 7 does not appear, and every bar starts two days ago, on the invoice's date.
                Assert.Equal({"2", "2", "3", "3"}, bars.Select(Function(b) b.Caption).OrderBy(Function(c) c).ToArray())
                Assert.Equal(2, bars.Where(Function(b) b.BarType = eBarType.eAccounted).Count())
                Assert.All(bars, Sub(b) Assert.Equal(Today.AddDays(-2), b.FromDate))
            End Using
            ' the chart, as the window shows it on the first Refresh, grouped by customer (the rows list's group column)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Run(Of AlroNix.Module.Win.ProductsGant_VC)(window, "aProductsGant_Refresh")
            ' The gantt is the single child control whose type name is exg2antt. It is held as
            ' Object, so the later Items, ItemFromPoint, HeaderHeight and DefaultItemHeight calls
            ' are late bound.
            Dim gantt As Object = CType(CType(view.FindItem("G2antt"), DevExpress.ExpressApp.Editors.ViewItem).Control, System.Windows.Forms.Control).Controls.Cast(Of Object)().Single(Function(c) c.GetType().Name = "exg2antt")
            ' FindItem looks up text in a given column: column 1 for the customer's group caption
            ' and column 0 for each chart row's Oid. A nonzero handle counts as found.
            Dim customer = gantt.Items.FindItem(invoice.Customers.FullName, 1)
            Assert.NotEqual(0, customer)
            ' chart comes from chartSpace, and its ProductsGantRows are the rows that the
            ' generation above saved for it.
            For Each row As ProductsGantRows In chart.ProductsGantRows
                Assert.NotEqual(0, gantt.Items.FindItem(row.Oid.ToString(), 0))
            Next
            ' the next Refresh draws the same rows once: the customer's group row and its two rows
            Run(Of AlroNix.Module.Win.ProductsGant_VC)(window, "aProductsGant_Refresh")
            ' The check probes six item slots below the header, one point into each slot at the
            ' default item height. Exactly three slots hold an item, so the second Refresh has not
            ' drawn the rows a second time.
            Assert.Equal(3, Enumerable.Range(0, 6).Count(Function(i) gantt.ItemFromPoint(0, gantt.HeaderHeight + i * gantt.DefaultItemHeight + 1) <> 0))
            Assert.Empty(dialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub GanttChain_ACustomersReportCorrectedOnTheSameDayKeepsTheNewQuantity()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' A chart row is created for a new customer and a new product, with its own chart and
            ' no bars, and is then saved.
            Dim row = os.CreateObject(Of ProductsGantRows)()
            row.ProductsGant = os.CreateObject(Of ProductsGant)()
            row.Customers = os.CreateObject(Of Customers)()
            row.Customers.FullName = NewName("K")
            row.Products = NewProducts(os, 1)(0)
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "ProductsGant_DetailView", True, row.ProductsGant)
            window.SetView(view)
            ' The gantt control is built so the row can be selected in it. The item is found by
            ' the row's Oid in column 0, and the report action works on that selection.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim gantt As Object = CType(CType(view.FindItem("G2antt"), DevExpress.ExpressApp.Editors.ViewItem).Control, System.Windows.Forms.Control).Controls.Cast(Of Object)().Single(Function(c) c.GetType().Name = "exg2antt")
            gantt.Items.SelectItem(gantt.Items.FindItem(row.Oid.ToString(), 0)) = True
            ' 5 reported, then corrected to 8 on the report's line
            For Each qtt In {5.0, 8.0}
                ' Each pass opens the report popup and writes the quantity onto the listed report
                ' with the largest QTT. The first pass writes 5 and the second writes 8.
                Accept(Of AlroNix.Module.Win.ProductsGant_VC)(window, "aProductsGant_CreateCustomersReport",
                    Sub(v) CType(v, DevExpress.ExpressApp.ListView).CollectionSource.List.Cast(Of ProductsGantCustomersReport)().OrderByDescending(Function(r) r.QTT).First().QTT = qtt)
            Next
            Using check = TestDatabase.NewObjectSpace(app)
                ' Afterwards the customer's report holds 8. The row's bar matching BarType=2 is
                ' captioned "8", so the correction also reaches the chart.
                Assert.Equal(8.0, check.FindObject(Of ProductsGantCustomersReport)(CriteriaOperator.Parse("Customers.Oid=?", row.Customers.Oid)).QTT)
                Assert.Equal("8", check.FindObject(Of ProductsGantRowsBar)(CriteriaOperator.Parse("ProductsGantRows.Oid=? AND BarType=2", row.Oid)).Caption)
            End Using
        End Using
    End Sub

    ''' <summary>A final production storage in of the quantity at the unit price into the storage, made days ago.</summary>
    Private Shared Sub TakenIn(ByVal os As XPObjectSpace, ByVal storage As Storage, ByVal product As Products, ByVal qtt As Double, ByVal price As Double, ByVal daysAgo As Integer)
        ' Each receipt gets its own StorageMoveType bound to the storage with the Production move
        ' type. The document number joins the product's short name and daysAgo, so two receipts of
        ' one product on different days get different numbers. The header is set to 10:00 on its
        ' day. Nothing is committed here.
        Dim header = os.CreateObject(Of StorageInHeader)()
        header.Storage = storage
        header.StorageMoveType = os.CreateObject(Of StorageMoveType)()
        header.StorageMoveType.Storage = storage
        header.StorageMoveType.MoveType = eMoveType.Production
        header.DocumentNumber = product.ShortName & daysAgo
        header.IsEditable = False
        header.CreateDate = Today.AddDays(-daysAgo).AddHours(10)
        Dim row = os.CreateObject(Of StorageInRows)()
        row.StorageInHeader = header
        row.Products = product
        row.QTT = qtt
        row.AveragePriceInHUF = price
    End Sub

    <Fact>
    Public Sub StorageDateChain_TheLedgerOfAProductGivesItsStockAndMovingAverageAtAPastDate()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim company = os.CreateObject(Of CustomersFrom)()
            company.FullName = NewName("D")
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = company.FullName
            storage.CustomersFrom = company
            Dim product = NewProducts(os, 1)(0)
            ' 10 at 90 taken in ten days ago, 4 invoiced a week ago, 5 at 120 taken in three days ago
            TakenIn(os, storage, product, 10, 90, 10)
            ' Four units of the product go out on a final invoice of the company that owns the
            ' storage, seven days ago. This falls between the two receipts.
            Dim invoice = InvoicedOrder(os, company, {product}, {4.0}, 7)
            TakenIn(os, storage, product, 5, 120, 3)
            os.CommitChanges()
            ' The ledger list is opened on its own new object space. The generate action runs from
            ' this list, and its popup lists products to choose from.
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(StorageDateClearingPrice), True)
            window.SetView(list)
            Accept(Of StorageDateVC)(window, "aGenerateStorageDateClearingPrice_Products",
                Sub(v) CType(v, DevExpress.ExpressApp.ListView).SetSelection({v.ObjectSpace.GetObjectByKey(Of Products)(product.Oid)}))
            Assert.Empty(dialogs.Messages)
            ' the price of the second receipt typed again on its ledger row: 150 instead of 120
            list.ObjectSpace.Refresh()
            ' The second receipt's ledger row is picked by its incoming quantity of 5.
            list.SetSelection({list.ObjectSpace.FindObject(Of StorageDateClearingPrice)(CriteriaOperator.Parse("Products.Oid=? and QTT_In=5", product.Oid))})
            Accept(Of StorageDateVC)(window, "aStorageDateClearingPrice_SetSIRPrice", Sub(v) CType(v.CurrentObject, SetSIRPrice_PopUp).AveragePriceInHUF = 150)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim ledger = New XPCollection(Of StorageDateClearingPrice)(check.Session, CriteriaOperator.Parse("Products.Oid=?", product.Oid)).OrderBy(Function(r) r.DateExecution).ToList()
                ' Quantity after each step, in date order: 10, then 10 − 4 = 6, then 6 + 5 = 11.
                Assert.Equal({10.0, 6.0, 11.0}, ledger.Select(Function(r) r.QTT_After).ToArray())
                ' the average stays on the issue and is taken again on the next receipt: (6 × 90 + 5 × 150) / 11 rounded
                Assert.Equal({90.0, 90.0, 117.0}, ledger.Select(Function(r) r.AveragePriceHUF_After).ToArray())
                ' Setting the price on the ledger row is expected to write it back onto the
                ' receipt's own StorageInRows.
                Assert.Equal(150.0, ledger.Last().StorageInRows.AveragePriceInHUF)
                ' the stock five days ago: the last ledger row on or before that day
                Assert.Equal(6.0, ledger.Last(Function(r) r.DateExecution <= Today.AddDays(-5)).QTT_After)
                ' the invoice row is costed at the average it left at
                Assert.Equal(360.0, check.GetObjectByKey(Of InvoiceHeader)(invoice.Oid).InvoiceRows.Cast(Of InvoiceRows)().Single().SumAveragePriceHUF)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LocationChain_TwoOfThreePacketsMoveToAnotherShelfThenThatWholeShelfMovesOn()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = NewName("L")
            ' The shelves take the storage name plus A, B and C, so shelves(0), (1) and (2) are A,
            ' B and C.
            Dim shelves = {"A", "B", "C"}.Select(
                Function(n)
                    Dim l = os.CreateObject(Of StorageLocation)()
                    l.Storage = storage
                    l.ShortName = storage.ShortName & n
                    Return l
                End Function).ToArray()
            ' three packets on shelf A, as the PDA collection puts them there
            Dim placed = Enumerable.Range(1, 3).Select(
                Function(i)
                    Dim c = os.CreateObject(Of StorageComputedLocations)()
                    c.StorageLocation = shelves(0)
                    c.QTT = 1
                    c.PacketNumber = storage.ShortName & i
                    Return c
                End Function).ToArray()
            ' Each packet has QTT 1 and a number made from the storage name and 1 to 3.
            os.CommitChanges()
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(StorageComputedLocations), True)
            window.SetView(list)
            ' Only the first two packets are selected, each fetched into the list's own object
            ' space.
            list.SetSelection(placed.Take(2).Select(Function(c) list.ObjectSpace.GetObject(c)).ToList())
            Accept(Of StorageComputedLocations_VC)(window, "aMoveProductsOtherLocation",
                Sub(v) CType(v.CurrentObject, MoveProductsOtherLocation_PopUp).NewStorageLocation = v.ObjectSpace.GetObject(shelves(1)))
            ' Refresh lets the list see that packet 1 is now on shelf B before the next move.
            list.ObjectSpace.Refresh()
            ' Packet 1 is now on B. Moving its location sends everything on B to C, which is
            ' packets 1 and 2, while packet 3 stays on A.
            list.SetSelection({list.ObjectSpace.GetObject(placed(0))})
            Accept(Of StorageComputedLocations_VC)(window, "aMoveLocationOtherLocation",
                Sub(v) CType(v.CurrentObject, MoveLocationOtherLocation_PopUp).NewStorageLocation = v.ObjectSpace.GetObject(shelves(2)))
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                ' The expected shelves, in packet order, are C, C, A.
                Assert.Equal({shelves(2).ShortName, shelves(2).ShortName, shelves(0).ShortName},
                             placed.Select(Function(c) check.GetObjectByKey(Of StorageComputedLocations)(c.Oid).StorageLocation.ShortName).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MoveEventsChain_RecalculatedFromTheStockListTheEventsCarryTheRunningFreeQuantityInDateOrder()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = NewName("E")
            Dim product = NewProducts(os, 1)(0)
            ' The events are all attached to this single receipt row. The stock row made below has
            ' the same storage and product.
            Dim received = os.CreateObject(Of StorageInRows)()
            received.Storage = storage
            received.Products = product
            ' taken in 10, issued 4, taken in 5, saved out of order and with no running quantity
            Dim events = {Tuple.Create(5.0, 1), Tuple.Create(10.0, 3), Tuple.Create(-4.0, 2)}.Select(
                Function(t)
                    Dim m = os.CreateObject(Of StorageMoveEvents)()
                    m.StorageInRows = received
                    m.QTT = t.Item1
                    m.ExecutionDate = Today.AddDays(-t.Item2)
                    Return m
                End Function).ToArray()
            Dim stock = os.CreateObject(Of StorageComputed)()
            stock.Storage = storage
            stock.Products = product
            os.CommitChanges()
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(StorageComputed), True)
            window.SetView(list)
            list.SetSelection({list.ObjectSpace.GetObject(stock)})
            ' The recalculation is run with the stock row selected in the list.
            Run(Of StorageMoveEventsVC)(window, "aRecalcStorageMoveEvents_StorageComputed")
            Using check = TestDatabase.NewObjectSpace(app)
                ' After recalculation, FullIndex should sort the events by date: 10 three days
                ' ago, −4 two days ago, then 5.
                Dim done = events.Select(Function(m) check.GetObjectByKey(Of StorageMoveEvents)(m.Oid)).OrderBy(Function(m) m.FullIndex).ToList()
                Assert.Equal({10.0, -4.0, 5.0}, done.Select(Function(m) m.QTT).ToArray())
                ' Running free quantity: 0 to 10, then 10 to 6, then 6 to 11. Each before value
                ' equals the previous after value.
                Assert.Equal({10.0, 6.0, 11.0}, done.Select(Function(m) m.QTT_Free_After).ToArray())
                Assert.Equal({0.0, 10.0, 6.0}, done.Select(Function(m) m.QTT_Free_Before).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OrderOutStockChain_AStockRowShowsItsProductsCirculationOfThisYearAndOfTheYearBefore()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = NewName("O")
            Dim product = NewProducts(os, 1)(0)
            Dim stock = os.CreateObject(Of StorageComputed)()
            stock.Storage = storage
            stock.Products = product
            ' The product's circulation: 12 in January of this year, 30 in January of the year before.
            For Each year As Integer In {Today.Year, Today.Year - 1}
                Dim circulation = os.CreateObject(Of StorageOutCirculation)()
                circulation.Storage = storage
                circulation.Products = product
                circulation.YearExecution = year
                ' Only Month01 is set. Total copies it, and Total is the value the rows grid shows
                ' below.
                circulation.Month01 = If(year = Today.Year, 12, 30)
                circulation.Total = circulation.Month01
            Next
            ' its first and second supplier priorities, numbered from 1 as the products' mass change numbers them
            For Each index As Integer In {1, 2}
                Dim priority = os.CreateObject(Of CustomersOrderPriority)()
                priority.Products = product
                priority.RowIndex = index
            Next
            Dim header = os.CreateObject(Of OrderOutStockHeader)()
            header.ShortName = storage.ShortName
            ' The query type and criterion limit the generation to stock rows of this test's
            ' storage. The name, a letter followed by hex digits, has no quote to break the
            ' criterion string.
            header.OrderOutStockQueryType = eOrderOutStockQueryType.eStorageComputed
            header.Criterion = "Storage.ShortName = '" & storage.ShortName & "'"
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, "OrderOutStockHeader_DetailView", True, header))
            ' The order-out rows are generated from the header's detail view.
            Run(Of OrderOutStockVC)(window, "aGenerateOrderOutStock")
            Using check = TestDatabase.NewObjectSpace(app)
                ' Single requires exactly one matching stock row, which gives one order row.
                Dim row = check.GetObjectByKey(Of OrderOutStockHeader)(header.Oid).OrderOutStockRows.Single()
                ' The row links this year's circulation (12) and last year's (30), each in its own
                ' slot.
                Assert.Equal({12.0, 30.0}, {row.StorageOutCirculation_CurrentYear.Month01, row.StorageOutCirculation_PrevYear.Month01})
                ' Priorities 1 and 2 land in slots 1 and 2. RowIndex is compared as Long.
                Assert.Equal({1L, 2L}, {row.CustomersOrderPriority1.RowIndex, row.CustomersOrderPriority2.RowIndex})
            End Using
            ' the header's rows list names each circulation by its total
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(window.View, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim rows = CType(CType(window.View, DetailView).FindItem("OrderOutStockRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            Dim grid = CType(rows.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).GridView
            ' Row 0 shows "12" and "30" in the two circulation columns, the Total of each.
            Assert.Equal({"12", "30"}, {grid.GetRowCellDisplayText(0, "StorageOutCirculation_CurrentYear"), grid.GetRowCellDisplayText(0, "StorageOutCirculation_PrevYear")})
        End Using
    End Sub

    Friend Shared Function NewGenerator(ByVal os As XPObjectSpace, ByVal name As String) As NumberGenerator
        ' Friend and Shared, so other tests in the assembly can make generators the same way. Four
        ' serial digits is why the takeover test expects the first number to start with "0001".
        Dim g = os.CreateObject(Of NumberGenerator)()
        g.ShortName = name
        g.SerialNumberDigit = 4
        Return g
    End Function

    <Fact>
    Public Sub TakeoverChain_TwoInstallationsHandedOverOnAFinalProtocolThenItsStornoFreesThem()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim previewed As New List(Of String)
            ' Handling CustomShowPreview records each report preview's criteria and marks it
            ' handled, so no preview window opens. The test later expects exactly one preview,
            ' carrying the protocol's number.
            AddHandler window.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().CustomShowPreview,
                Sub(s, e)
                    previewed.Add(e.Criteria.ToString())
                    e.Handled = True
                End Sub
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name As String = NewName("T")
            Dim installationType = os.CreateObject(Of InstallationType)()
            installationType.NumberGenerator = NewGenerator(os, "I" & name)
            Dim installations = {1, 2}.Select(
                Function(i)
                    Dim inst = os.CreateObject(Of Installation)()
                    inst.InstallationType = installationType
                    inst.Description = name & i
                    Return inst
                End Function).ToArray()
            Dim header = os.CreateObject(Of TakeoverProtocolHeader)()
            header.TakeoverProtocolType = os.CreateObject(Of TakeoverProtocolType)()
            header.TakeoverProtocolType.ShortName = name
            header.TakeoverProtocolType.NumberGenerator = NewGenerator(os, "H" & name)
            ' The protocol type gets report data of its own, named from the test name, for the
            ' preview that the finalize step asks for.
            header.TakeoverProtocolType.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "Takeover " & name}
            header.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            header.Customers = os.CreateObject(Of Customers)()
            header.Customers.FullName = name
            header.DateExecution = Today
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "TakeoverProtocolHeader_DetailView", True, header)
            window.SetView(view)
            ' its editors, as the window shows them: adding a row puts the focus back on the installation editor
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' an empty protocol is not finalized
            Run(Of TakeOverProtocolVC)(window, "aFinalize_TPR")
            ' Finalizing with no rows must raise a message containing this text, and the header
            ' stays editable.
            Assert.Contains(dialogs.Messages, Function(m) m.Contains("*Legalább egy sornak"))
            Assert.True(header.IsEditable)
            For Each inst In installations
                ' Each installation is put into the row entry field and moved into the table, so
                ' the protocol ends up with two rows.
                header.row_Installation = inst
                Run(Of TakeOverProtocolVC)(window, "aToTable_TPR")
            Next
            ' The second finalize runs with both rows in place.
            Run(Of TakeOverProtocolVC)(window, "aFinalize_TPR")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim done = check.GetObjectByKey(Of TakeoverProtocolHeader)(header.Oid)
                Assert.False(done.IsEditable)
                ' A fresh four-digit generator gives a number starting with "0001". Each
                ' installation's protocol row must point back at this header.
                Assert.StartsWith("0001", done.DocumentNumber)
                Assert.All(installations, Sub(i) Assert.Equal(header.Oid, check.GetObjectByKey(Of Installation)(i.Oid).TakeoverProtocolRows.TakeoverProtocolHeader.Oid))
            End Using
            ' header is the view's own object, so it holds the number the action set. The single
            ' recorded preview must contain that number.
            Assert.Contains(header.DocumentNumber, previewed.Single())
            ' the final protocol is cancelled on its list
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(TakeoverProtocolHeader), True)
            window.SetView(list)
            list.SetSelection({list.ObjectSpace.GetObject(header)})
            Run(Of TakeOverProtocolVC)(window, "aStorno_TPR")
            Using check = TestDatabase.NewObjectSpace(app)
                ' After the cancellation the header is marked IsStorno and both installations have
                ' no protocol row.
                Assert.True(check.GetObjectByKey(Of TakeoverProtocolHeader)(header.Oid).IsStorno)
                Assert.All(installations, Sub(i) Assert.Null(check.GetObjectByKey(Of Installation)(i.Oid).TakeoverProtocolRows))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TakeoverChain_AFinalProtocolOpensLockedWithoutItsRowEntry()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name As String = NewName("T")
            Dim header = os.CreateObject(Of TakeoverProtocolHeader)()
            header.TakeoverProtocolType = os.CreateObject(Of TakeoverProtocolType)()
            header.TakeoverProtocolType.ShortName = name
            header.TakeoverProtocolType.NumberGenerator = NewGenerator(os, "H" & name)
            header.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            header.Customers = os.CreateObject(Of Customers)()
            header.Customers.FullName = name
            header.DateExecution = Today
            ' The header is saved as not editable, as a finalized protocol would be.
            header.IsEditable = False
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "TakeoverProtocolHeader_DetailView", True, header)
            window.SetView(view)
            ' The window's controls are built before the checks, as when the window shows the
            ' protocol.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' With a locked header, the row entry action must be inactive and the date editor must
            ' not allow edits.
            Assert.False(window.GetController(Of TakeOverProtocolVC)().Actions("aToTable_TPR").Active)
            Assert.False(CType(view.FindItem("DateExecution"), DevExpress.ExpressApp.Editors.PropertyEditor).AllowEdit)
        End Using
    End Sub

    <Fact>
    Public Sub DirectoryChain_ACustomerWithoutAddressGetsItsFolderUnderTheCustomersRoot()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name As String = NewName("C")
            Dim customer = os.CreateObject(Of Customers)()
            customer.FullName = name
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, customer))
            ' The folder action runs on the customer's detail view. The customer has only a full
            ' name set.
            Run(Of CustomersVC)(window, "aCustomers_CreateBusinessDirectory")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim folder = check.GetObjectByKey(Of Customers)(customer.Oid).MasterBusinessDirectory
                ' The folder's short name must begin with the customer's name followed by two
                ' spaces, and its parent must be the root checked by name on the next line.
                Assert.StartsWith(name & "  ", folder.ShortName)
                Assert.Equal("Ügyfelek", folder.BusinessDirectory_Parent.ShortName)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DirectoryChain_TwoProductGroupsAndAServiceEachGetTheirFolderUnderItsKindsRootOnce()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name As String = NewName("B")
            Dim groups = {1, 2}.Select(
                Function(i)
                    Dim g = os.CreateObject(Of ProductsGroups)()
                    g.ShortName = name & i
                    Return g
                End Function).ToArray()
            ' The service gets a list price, a new unit and a new VAT. Its short name equals the
            ' test name, so its folder is found by the same prefix as the groups' folders.
            Dim service = os.CreateObject(Of Services)()
            service.ShortName = name
            service.ListPriceHUF = 1000
            service.Units = os.CreateObject(Of Units)()
            service.Units.ShortName = "h"
            service.VAT = os.CreateObject(Of VAT)()
            service.VAT.ShortName = name
            os.CommitChanges()
            ' groups(0) is appended, so the first group's action runs twice. The checks below
            ' expect no second folder from the repeat.
            For Each g In groups.Concat({groups(0)})
                window.SetView(app.CreateDetailView(os, g))
                Run(Of ProductsGroups_VC)(window, "aProductsGroups_CreateBusinessDirectory")
            Next
            window.SetView(app.CreateDetailView(os, service))
            Run(Of Services_VC)(window, "aServices_CreateBusinessDirectory")
            Using check = TestDatabase.NewObjectSpace(app)
                ' Folders are found by name prefix: the service's folder has the bare name, and
                ' the groups' folders add 1 and 2.
                Dim folders = New XPCollection(Of BusinessDirectory)(check.Session, CriteriaOperator.Parse("StartsWith(ShortName, ?)", name)).ToList()
                ' Exactly three folders are expected. The bare name sorts first because it is a
                ' prefix of the other two.
                Assert.Equal({name, name & 1, name & 2}, folders.Select(Function(f) f.ShortName).OrderBy(Function(n) n).ToArray())
                ' In the same order, the service folder sits under the first root name and both
                ' group folders under the second.
                Assert.Equal({"Szolgáltatások", "Termékek", "Termékek"}, folders.OrderBy(Function(f) f.ShortName).Select(Function(f) f.BusinessDirectory_Parent.ShortName).ToArray())
                ' Both group folders share one parent Oid, so the products' root is not created
                ' again for the second group.
                Assert.Equal(1, folders.Where(Function(f) f.BusinessDirectory_Parent.ShortName = "Termékek").Select(Function(f) f.BusinessDirectory_Parent.Oid).Distinct().Count())
                ' After the repeated run, the first group still points at its original folder.
                Assert.Equal(folders.Single(Function(f) f.ShortName = name & 1).Oid, check.GetObjectByKey(Of ProductsGroups)(groups(0).Oid).MasterBusinessDirectory.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BarcodeGeneratorSavesABarcodeForASelectedProductWithNone()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim product = NewProducts(os, 1)(0)
            os.CommitChanges()
            ' The list is built from the model's Products_ListView over os, the same space the
            ' product was made in, so the product can be selected directly.
            Dim list = app.CreateListView("Products_ListView", app.CreateCollectionSource(os, GetType(Products), "Products_ListView"), True)
            window.SetView(list)
            list.SetSelection({product})
            Run(Of ProductsVC)(window, "aProductsBarcodeGenerator")
            ' The new product had no barcode set. After the action it has one when read back from
            ' a new object space.
            Assert.NotNull(TestDatabase.NewObjectSpace(app).GetObjectByKey(Of Products)(product.Oid).Barcode)
        End Using
    End Sub

    <Fact>
    Public Sub TechnologyChain_TwoProductsAddedToATechnologyOneTakenOffAgain()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim products = NewProducts(os, 2)
            Dim technology = os.CreateObject(Of Technologies)()
            technology.ShortName = products(0).ShortName
            technology.TechnologiesParameters = os.CreateObject(Of TechnologiesParameters)()
            technology.TechnologiesParameters.ShortName = technology.ShortName
            ' The technology's parameters get their own generator named after the technology.
            technology.TechnologiesParameters.NumberGenerator = NewGenerator(os, technology.ShortName)
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, technology)
            window.SetView(view)
            ' The Products item's nested list view has a frame of its own, and the technology
            ' actions are run on that frame.
            Dim nested = CType(view.FindItem("Products"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            Accept(Of Technologies_VC)(nested.Frame, "aTechnologies_AddProducts",
                Sub(v) CType(v, DevExpress.ExpressApp.ListView).SetSelection(products.Select(Function(p) v.ObjectSpace.GetObjectByKey(Of Products)(p.Oid)).ToList()))
            ' Reloading lets the nested list show the products just added, so products(0) can be
            ' picked from it.
            nested.CollectionSource.Reload()
            nested.SetSelection({nested.CollectionSource.List.Cast(Of Products)().Single(Function(p) p.Oid = products(0).Oid)})
            Run(Of Technologies_VC)(nested.Frame, "aTechnologies_RemoveProducts")
            Using check = TestDatabase.NewObjectSpace(app)
                ' After the removal, only products(1) is left linked to the technology.
                Assert.Equal({products(1).Oid}, check.GetObjectByKey(Of Technologies)(technology.Oid).Products.Cast(Of Products)().Select(Function(p) p.Oid).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TechnologyChain_ACustomerAddedTwiceIsTakenOffOnce()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim technology = os.CreateObject(Of Technologies)()
            technology.ShortName = NewName("T")
            technology.TechnologiesParameters = os.CreateObject(Of TechnologiesParameters)()
            technology.TechnologiesParameters.ShortName = technology.ShortName
            technology.TechnologiesParameters.NumberGenerator = NewGenerator(os, technology.ShortName)
            Dim customer = os.CreateObject(Of Customers)()
            customer.FullName = technology.ShortName
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, technology)
            window.SetView(view)
            Dim nested = CType(view.FindItem("Customers"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            For i = 1 To 2
                ' The same customer is added through the popup twice, each time fetched into the
                ' popup's space.
                Accept(Of Technologies_VC)(nested.Frame, "aTechnologies_AddCustomers",
                    Sub(v) CType(v, DevExpress.ExpressApp.ListView).SetSelection({v.ObjectSpace.GetObjectByKey(Of Customers)(customer.Oid)}))
            Next
            nested.CollectionSource.Reload()
            nested.SetSelection({nested.CollectionSource.List.Cast(Of Customers)().Single(Function(c) c.Oid = customer.Oid)})
            Run(Of Technologies_VC)(nested.Frame, "aTechnologies_RemoveCustomers")
            ' A single removal leaves the technology with no customers.
            Assert.Empty(TestDatabase.NewObjectSpace(app).GetObjectByKey(Of Technologies)(technology.Oid).Customers)
        End Using
    End Sub

    <Fact>
    Public Sub InstallationChain_TheFirstGroupOfTwoOfThreeDocumentationsChangedTheUntickedSecondGroupKept()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name As String = NewName("D")
            ' All three documentations share the first group name and have old1, old2 and old3 as
            ' their second group.
            Dim docs = {1, 2, 3}.Select(
                Function(i)
                    Dim d = os.CreateObject(Of InstallationDocumentations)()
                    d.RowGroup1 = name
                    d.RowGroup2 = "old" & i
                    Return d
                End Function).ToArray()
            os.CommitChanges()
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(InstallationDocumentations), True)
            window.SetView(list)
            ' Only the first two documentations are selected.
            list.SetSelection(docs.Take(2).Select(Function(d) list.ObjectSpace.GetObject(d)).ToList())
            Accept(Of InstallationVC)(window, "aInstallation_ChangeGroups",
                Sub(v)
                    ' The popup comes filled with the selected rows' shared first group, and both
                    ' change flags come ticked.
                    Dim change = CType(v.CurrentObject, Installation_ChangeGroups_PopUp)
                    Assert.Equal(name, change.RowGroup1)
                    ' both groups come ticked; the second is unticked
                    Assert.True(change.Change_RowGroup1 And change.Change_RowGroup2)
                    change.RowGroup1 = name & "new"
                    change.RowGroup2 = "not ticked"
                    change.Change_RowGroup2 = False
                End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim done = docs.Select(Function(d) check.GetObjectByKey(Of InstallationDocumentations)(d.Oid)).ToList()
                ' The two selected rows take the new first group and the unselected third keeps
                ' it. The second group is unchanged everywhere because its flag was unticked.
                Assert.Equal({name & "new", name & "new", name}, done.Select(Function(d) d.RowGroup1).ToArray())
                Assert.Equal({"old1", "old2", "old3"}, done.Select(Function(d) d.RowGroup2).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StorageInPriceChain_PricesTypedIntoTheRowsGridOfAStorageInAreSavedOnTheRows()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = NewName("R")
            Dim products = NewProducts(os, 2)
            ' A receipt of 10 at price 0, dated today, for the first product.
            TakenIn(os, storage, products(0), 10, 0, 0)
            ' The True argument makes FindObject also search the object space's uncommitted
            ' objects, so TakenIn's unsaved row is found and gives its header.
            Dim header = os.FindObject(Of StorageInRows)(CriteriaOperator.Parse("Products.Oid=?", products(0).Oid), True).StorageInHeader
            ' A second row of 4 for the other product is added to the same header, with no price.
            Dim second = os.CreateObject(Of StorageInRows)()
            second.StorageInHeader = header
            second.Products = products(1)
            second.QTT = 4
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, header)
            window.SetView(view)
            ' The view is placed in a shown form and DoEvents pumps its messages, so the grid has
            ' built its rows before they are read.
            Using form As New System.Windows.Forms.Form With {.Width = 900, .Height = 700}
                Dim control = CType(DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)), System.Windows.Forms.Control)
                form.Controls.Add(control)
                form.Show()
                System.Windows.Forms.Application.DoEvents()
                Dim rows = CType(view.FindItem("StorageInRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
                Dim grid = CType(CType(rows.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).Grid, System.Windows.Forms.Control)
                Dim table = grid.Controls.OfType(Of System.Windows.Forms.DataGridView)().Single()
                ' Each DataGridView column carries its GridColumn in Tag, and the price column is
                ' found by the field name AveragePriceInHUF.
                Dim price = table.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn)().Single(Function(c) CType(c.Tag, DevExpress.XtraGrid.Columns.GridColumn).FieldName = "AveragePriceInHUF")
                ' The price column must accept input.
                Assert.False(price.ReadOnly)
                For Each r As System.Windows.Forms.DataGridViewRow In table.Rows
                    ' Each row's Tag is its StorageInRows, and the quantity tells the rows apart:
                    ' the row of 10 gets "90" and the row of 4 gets "120".
                    r.Cells(price.Index).Value = If(CType(r.Tag, StorageInRows).QTT = 10, "90", "120")
                Next
            End Using
            ' Saving runs after the form is disposed. The typed prices are expected on the saved
            ' rows, 90 for the first product and 120 for the second.
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal({90.0, 120.0}, products.Select(Function(p) check.FindObject(Of StorageInRows)(CriteriaOperator.Parse("Products.Oid=?", p.Oid)).AveragePriceInHUF).ToArray())
            End Using
        End Using
    End Sub
End Class
