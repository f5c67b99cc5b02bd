' Tests that drive the application's own view controllers, on views set into a test window,
' through the storage chains: an inventory count and its difference, recipe executions, and
' delivery notes made, cancelled and reopened from storage lines. Each test builds fresh data with
' StockedStorage and the other helpers, runs the actions with Run, Accept or
' SalesChainTests.Press, and then checks the outcome. The checks read free stock, rows and flags
' in a new object space, so they see only what was committed. All the tests share the DialogCloser
' from TestDatabase, and read its Messages to check whether a message box was shown. Helpers build
' on one another in a fixed order: a storage must be stocked before a recipe execution or an order
' row can draw on it.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module

''' <summary>
''' The storage chains after the stock is taken in: an inventory count with a difference booked as
''' an inventory storage out, and a recipe executed (its components issued, its product taken in),
''' through the program's own controllers on the views of a window the application makes.
''' </summary>
Public Class StorageChainTests
    ''' <summary>
    ''' The closer is shared through TestDatabase, not owned by this class; its Messages list
    ''' gathers every message the controllers show while a test runs.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        ' xUnit makes a new instance for each test, so clearing here means a test's Messages holds
        ' only what that test caused.
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>Shows the view, opens the action's popup with OK and Cancel, lets the user fill it and presses OK.</summary>
    Private Shared Sub Accept(Of T As Controller)(ByVal app As XafApplication, ByVal window As Window, ByVal view As View, ByVal id As String, ByVal fill As Action(Of Object))
        ' The controller is looked up on the window, so the view must be the window's before the
        ' action is taken; a view already in the window is not set again.
        If window.View IsNot view Then window.SetView(view)
        ' The id must name a PopupWindowShowAction on controller T; any other kind of action fails
        ' this cast.
        Dim action = CType(window.GetController(Of T)().Actions(id), PopupWindowShowAction)
        ' The DialogController gives the popup its OK and Cancel, and it is passed to Accept below
        ' as the controller that accepted.
        Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
        Dim popup = app.CreateWindow(TemplateContext.PopupWindow, {dialog}, False)
        ' GetPopupWindowParams builds the popup view through the action's own handlers, so fill
        ' works on the object the controller itself prepared.
        popup.SetView(action.GetPopupWindowParams().View)
        ' fill gets the popup object untyped, and each caller casts it to the popup class it
        ' expects.
        fill(popup.View.CurrentObject)
        ' Accept runs the action's execute handlers as if OK had been pressed in the popup.
        action.Accept(popup, dialog)
    End Sub

    ''' <summary>A storage of a new own company, three products, and 12 of the first and 3.5 of the second taken in (typed row by row, finalized).</summary>
    Private Shared Function StockedStorage(ByVal app As XafApplication, ByVal window As Window, ByVal products As List(Of Products)) As Storage
        ' A separate object space, committed here, lets each caller bring the storage into its own
        ' space with GetObject.
        Dim os = TestDatabase.NewObjectSpace(app)
        ' The name is "S" plus 9 hex digits of a new GUID, so objects named after it stay distinct
        ' between calls in one test and between runs.
        Dim name As String = "S" & Guid.NewGuid().ToString("N").Substring(0, 9)
        Dim storage = os.CreateObject(Of Storage)()
        storage.ShortName = name
        storage.CustomersFrom = os.CreateObject(Of CustomersFrom)()
        storage.CustomersFrom.FullName = name
        ' Each of the four number generators gets its own prefix on the storage name, so no two
        ' share a name.
        storage.NumberGeneratorIn = Generator(os, "SI" & name)
        storage.NumberGeneratorOut = Generator(os, "SO" & name)
        storage.NumberGeneratorInS = Generator(os, "SIS" & name)
        storage.NumberGeneratorOutS = Generator(os, "SOS" & name)
        storage.ReportIn = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "In " & name}
        storage.ReportOut = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "Out " & name}
        ' A single unit is shared by all three products.
        Dim piece = os.CreateObject(Of Units)()
        piece.ShortName = "db"
        ' Products are appended to the caller's list and then read back at i - 1, so the list must
        ' be empty on entry; otherwise the indexes would point at earlier items.
        For i = 1 To 3
            products.Add(os.CreateObject(Of Products)())
            products(i - 1).ProductNumber = name & i
            products(i - 1).ShortName = name & i
            products(i - 1).Units = piece
        Next
        ' The intake document uses a NormalInput move type, which is tied to this storage.
        Dim header = os.CreateObject(Of StorageInHeader)()
        header.Storage = storage
        header.StorageMoveType = MoveType(os, storage, eMoveType.NormalInput)
        ' The header and its references are committed before the detail view is made, so the
        ' controllers work on saved objects.
        os.CommitChanges()
        Dim view = app.CreateDetailView(os, header)
        ' Each pass types one row into the header's row_ fields and adds it with
        ' aToTable_StorageIn: 12 of the first product, then 3.5 of the second. The third product
        ' gets no stock and later serves as a recipe's output.
        For Each typed In {Tuple.Create(products(0), 12.0), Tuple.Create(products(1), 3.5)}
            header.row_Products = typed.Item1
            header.row_QTT_WILL = typed.Item2
            Run(Of StorageTransactionsInVC)(window, view, "aToTable_StorageIn")
        Next
        ' Finalizing comes only after both rows have been added. The storage is returned from this
        ' helper's object space, so callers must use GetObject to bring it into theirs.
        Run(Of StorageTransactionsInVC)(window, view, "aFinalize_StorageIn")
        Return storage
    End Function

    ''' <summary>
    ''' The move type is created but not committed here; the caller's next CommitChanges saves it
    ''' together with the document that uses it.
    ''' </summary>
    Private Shared Function MoveType(ByVal os As XPObjectSpace, ByVal storage As Storage, ByVal type As eMoveType) As StorageMoveType
        Dim move = os.CreateObject(Of StorageMoveType)()
        move.Storage = storage
        move.MoveType = type
        Return move
    End Function

    <Fact>
    Public Sub InventoryChain_CountWithAShortageGivesItsDifferenceRowAndTheShortageIsIssuedAsAnInventoryOut()
        ' Using disposes both the window and the application at the end of the test.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' Previews is set on the window before any action runs, so any preview an action opens
            ' is caught.
            Dim previewed = Previews(window)
            Dim products As New List(Of Products)
            Dim storage = StockedStorage(app, window, products)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim parameters = os.CreateObject(Of InventoryParameters)()
            ' GetObject brings the storage from StockedStorage's object space into this one.
            parameters.Storage = os.GetObject(storage)
            parameters.CustomersFrom = parameters.Storage.CustomersFrom
            parameters.NumberGenerator = Generator(os, "L" & storage.ShortName)
            ' This person serves as both creator and inspector of the inventory.
            Dim counter = os.CreateObject(Of HRPerson)()
            counter.LastName = storage.ShortName
            ' The parameters and the person are committed first, so the popup's own session can
            ' load them by Oid.
            os.CommitChanges()
            ' Create inventory on the inventory list: the popup's storage and closing time
            Accept(Of InventoryVC)(app, window, app.CreateListView(os, GetType(InventoryHeader), True), "aCreateInventoryHeader",
                Sub(p)
                    ' The popup object lives in its own session, so every reference is loaded by
                    ' key through popup.Session rather than taken from os.
                    Dim popup = CType(p, CreateInventoryHeader_PopUp)
                    popup.Storage = popup.Session.GetObjectByKey(Of Storage)(storage.Oid)
                    popup.InventoryParameters = popup.Session.GetObjectByKey(Of InventoryParameters)(parameters.Oid)
                    ' The closing time is set one minute after now.
                    popup.DateClose = Now.AddMinutes(1)
                    popup.InventoryCreator = popup.Session.GetObjectByKey(Of HRPerson)(counter.Oid)
                    popup.InventoryInspector = popup.InventoryCreator
                End Sub)
            ' The header is found by its storage's Oid; the storage is new, so the header made by
            ' the popup is the only match.
            Dim header = os.FindObject(Of InventoryHeader)(CriteriaOperator.Parse("Storage.Oid=?", storage.Oid))
            ' The sheet holds the booked stock: 12 and 3.5, sorted descending. The unstocked third
            ' product has no row, so exactly two quantities are expected.
            Assert.Equal({12.0, 3.5}, header.InventorySC.Cast(Of InventorySC).OrderByDescending(Function(r) r.QTT).Select(Function(r) r.QTT).ToArray())
            ' the count found 10 of the first product and all of the second
            For Each row As InventorySC In header.InventorySC
                ' Of the first product only 10 were found; every other row is found as booked, so
                ' only the first product has a difference.
                row.QTT_Found = If(row.Products.Oid = products(0).Oid, 10.0, row.QTT)
            Next
            os.CommitChanges()
            ' The InventoryDifferent member is shown as a nested list with the header as master,
            ' because that is the view aCreateDifferent runs on.
            Dim member = DevExpress.ExpressApp.XafTypesInfo.Instance.FindTypeInfo(GetType(InventoryHeader)).FindMember("InventoryDifferent")
            Dim differences = app.CreateListView("InventoryHeader_InventoryDifferent_ListView", New PropertyCollectionSource(os, GetType(InventoryHeader), header, member), False)
            Run(Of InventoryVC)(window, differences, "aCreateDifferent")
            ' Single requires exactly one difference row where found and free disagree; the second
            ' product must match.
            Dim shortage = header.InventoryDifferent.Cast(Of InventoryDifferent).Single(Function(d) d.QTT_SC_Found <> d.QTT_SC_Free)
            Assert.Equal(products(0).Oid, shortage.Products.Oid)
            ' Found minus free is 10 - 12 = -2.
            Assert.Equal(-2.0, shortage.QTT_SC_Found - shortage.QTT_SC_Free)

            ' the shortage is issued as an inventory storage out
            Dim out = os.CreateObject(Of StorageOutHeader)()
            out.Storage = os.GetObject(storage)
            ' An Inventory move type marks this storage out as the booking of the count's
            ' difference.
            out.StorageMoveType = MoveType(os, out.Storage, eMoveType.Inventory)
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, out)
            out.row_OutMode = eOutMode.eProducts
            ' The StorageComputed row of this storage and product is what the out row draws its
            ' stock from.
            out.row_StorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage.Oid=? and Products.Oid=?", storage.Oid, products(0).Oid))
            ' Free minus found is 12 - 10 = 2, the quantity issued.
            out.row_QTT_Will = shortage.QTT_SC_Free - shortage.QTT_SC_Found
            Run(Of StorageTransactionsOutVC)(window, view, "aToTable_StorageOut")
            Run(Of StorageTransactionsOutVC)(window, view, "aFinalize_StorageOut")
            ' 12 taken in, minus 2 issued, leaves 10 free.
            Assert.Equal(10.0, FreeStock(app, storage, products(0)))
        End Using
    End Sub

    <Fact>
    Public Sub InventoryHeaderGivenItsParametersTakesTheirWorksheetIntoItsSheet()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' The cast assumes a WinForms application, since CreateViewControl below needs its
            ' show view strategy.
            Dim strategy = CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' "I" plus 9 GUID hex digits, written into the sheet and later looked for in the
            ' header's sheet.
            Dim name As String = "I" & Guid.NewGuid().ToString("N").Substring(0, 9)
            ' the parameters' worksheet typed in their sheet and saved
            Dim parameters = os.CreateObject(Of InventoryParameters)()
            ' A fresh storage, owner and generator are created for these parameters.
            parameters.Storage = os.CreateObject(Of Storage)()
            parameters.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            parameters.NumberGenerator = Generator(os, name)
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "InventoryParameters_DetailView", True, parameters)
            window.SetView(view)
            ' Creating the view's controls is what makes FindItem(...).Control return the
            ' spreadsheet control.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, strategy)
            ' The name goes into the first cell of the active sheet of the parameters' worksheet.
            CType(view.FindItem("ExcelProperty").Control, AlroNix.Module.Win.ExcelUserControl).FpSpreadControl.ActiveSheet.Cells(0, 0).Value = name
            ' The window's Save action stores the typed worksheet with the parameters.
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            ' a new header given these parameters shows their worksheet
            view = app.CreateDetailView(os, "InventoryHeader_DetailView", True, os.CreateObject(Of InventoryHeader)())
            window.SetView(view)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, strategy)
            ' Assigning the parameters is all that happens before the check, so the worksheet must
            ' reach the header's sheet through that assignment.
            CType(view.CurrentObject, InventoryHeader).InventoryParameters = parameters
            Assert.Equal(name, CType(view.FindItem("ExcelProperty").Control, AlroNix.Module.Win.ExcelUserControl).FpSpreadControl.ActiveSheet.Cells(0, 0).Value)
        End Using
    End Sub

    <Fact>
    Public Sub InventoryHeaderWhoseParametersHaveNoWorksheetKeepsItsSheetOnLoadFromParameters()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name As String = "I" & Guid.NewGuid().ToString("N").Substring(0, 9)
            Dim header = os.CreateObject(Of InventoryHeader)()
            ' These parameters never get a worksheet typed or saved.
            header.InventoryParameters = os.CreateObject(Of InventoryParameters)()
            header.InventoryParameters.Storage = os.CreateObject(Of Storage)()
            header.InventoryParameters.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            header.InventoryParameters.NumberGenerator = Generator(os, name)
            ' The header is given a creator, and the same person is used as inspector.
            header.InventoryCreator = os.CreateObject(Of HRPerson)()
            header.InventoryCreator.LastName = name
            header.InventoryInspector = header.InventoryCreator
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "InventoryHeader_DetailView", True, header)
            window.SetView(view)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' The sheet object is kept so the same cell can be read after the action.
            Dim sheet = CType(view.FindItem("ExcelProperty").Control, AlroNix.Module.Win.ExcelUserControl).FpSpreadControl.ActiveSheet
            sheet.Cells(0, 0).Value = name
            ' The load action is a SimpleAction on the Win InventoryVC, run directly on the
            ' window's view.
            CType(window.GetController(Of AlroNix.Module.Win.InventoryVC)().Actions("aInventoryHeader_LoadSpreadFromParameters"), SimpleAction).DoExecute()
            ' The typed name must survive, because loading from parameters without a worksheet
            ' must leave the sheet as it is.
            Assert.Equal(name, sheet.Cells(0, 0).Value)
        End Using
    End Sub

    ''' <summary>A recipe making one of the third product from 2 of the first and 0.5 of the second, and an execution of it in the given quantity, shown in its detail view.</summary>
    Private Shared Function RecipeExecution(ByVal app As XafApplication, ByVal storage As Storage, ByVal products As List(Of Products), ByVal qtt As Double) As DetailView
        ' Everything is made in a new object space, and the storage and products are brought in
        ' with GetObject.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim recipe = os.CreateObject(Of Recipe)()
        ' Each tuple pairs a product index with the quantity needed for one unit of output: 2 of
        ' the first and 0.5 of the second.
        For Each part In {Tuple.Create(0, 2.0), Tuple.Create(1, 0.5)}
            Dim from = os.CreateObject(Of RecipeFrom)()
            from.Recipe = recipe
            from.Products = os.GetObject(products(part.Item1))
            from.Storage = os.GetObject(storage)
            from.QTT = part.Item2
        Next
        Dim made = os.CreateObject(Of RecipeTo)()
        made.Recipe = recipe
        made.Products = os.GetObject(products(2))
        made.Storage = os.GetObject(storage)
        ' One unit of output per execution unit, so an execution of q issues 2q and 0.5q and takes
        ' in q of the third product.
        made.QTT = 1
        ' 450 is the list price the third product is expected to be taken in at.
        made.ListPriceHUF = 450
        Dim type = os.CreateObject(Of RecipeExecutionSimpleType)()
        type.CustomersFrom = os.GetObject(storage.CustomersFrom)
        type.NumberGenerator = Generator(os, "R" & storage.ShortName)
        ' A Production move type on the output's storage, carried by the execution type.
        type.StorageMoveType = MoveType(os, made.Storage, eMoveType.Production)
        Dim execution = os.CreateObject(Of RecipeExecutionSimple)()
        execution.Recipe = recipe
        execution.RecipeExecutionSimpleType = type
        execution.CustomersFrom = type.CustomersFrom
        ' For example, q = 3 needs 6 of the first product and 1.5 of the second.
        execution.QTT = qtt
        os.CommitChanges()
        ' The view is not put into a window here; Accept does that when the action is run.
        Return app.CreateDetailView(os, "RecipeExecutionSimple_DetailView", True, execution)
    End Function

    <Fact>
    Public Sub RecipeChain_ExecutionIssuesTheComponentsInTheRecipesQuantitiesAndTakesTheProductIn()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim previewed = Previews(window)
            Dim products As New List(Of Products)
            Dim storage = StockedStorage(app, window, products)
            ' An execution of 3 needs 6 of the 12 free and 1.5 of the 3.5 free, so the stock
            ' covers it.
            Dim view = RecipeExecution(app, storage, products, 3)
            ' The popup is accepted as the controller prepared it; fill changes nothing.
            Accept(Of RecipeExecutionSimpleVC)(app, window, view, "aRecipeExecutionFrom", Sub(p) Return)
            Assert.Empty(dialogs.Messages)
            ' 12 - 6 = 6 and 3.5 - 1.5 = 2 left, and 3 of the third product taken in from nothing.
            Assert.Equal(6.0, FreeStock(app, storage, products(0)))
            Assert.Equal(2.0, FreeStock(app, storage, products(1)))
            Assert.Equal(3.0, FreeStock(app, storage, products(2)))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim issued = New XPCollection(Of StorageOutRows)(check.Session, CriteriaOperator.Parse("StorageOutHeader.RecipeExecutionSimple.Oid=?", view.CurrentObject))
                ' The issued rows hold 1.5 and 6, sorted ascending.
                Assert.Equal({1.5, 6.0}, issued.Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())
                ' Both components are issued on one storage out document.
                Dim document = issued.Select(Function(r) r.StorageOutHeader).Distinct().Single()
                ' The storage out is finalized, so it is no longer editable, and its number is
                ' among the previewed texts.
                Assert.False(document.IsEditable)
                Assert.Contains(previewed, Function(c) c.Contains(document.DocumentNumber))
                ' The made product is taken in at the recipe's list price of 450.
                Assert.Equal(450.0, check.FindObject(Of StorageInRows)(CriteriaOperator.Parse("Products.Oid=?", products(2).Oid)).AveragePriceInHUF)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RecipeNeedingMoreOfAComponentThanIsFreeIsRefusedAndRunsOnceLoweredToTheStock()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim previewed = Previews(window)
            Dim products As New List(Of Products)
            Dim storage = StockedStorage(app, window, products)
            ' An execution of 7 needs 14 of the first product, but only 12 are free.
            Dim view = RecipeExecution(app, storage, products, 7)
            Accept(Of RecipeExecutionSimpleVC)(app, window, view, "aRecipeExecutionFrom", Sub(p) Return)
            ' Exactly one message is shown, and it must contain this text.
            Assert.Contains("Nem kivitelezhető", dialogs.Messages.Single())
            ' Nothing was issued, so the first product still has all 12.
            Assert.Equal(12.0, FreeStock(app, storage, products(0)))
            Using check = TestDatabase.NewObjectSpace(app)
                ' No StorageComputed row exists for the third product, so nothing of it was taken
                ' in.
                Assert.Null(check.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products.Oid=?", products(2).Oid)))
            End Using
            ' the same execution, lowered to what the stock covers, is run again from its window
            CType(view.CurrentObject, RecipeExecutionSimple).QTT = 5
            ' The lowered quantity is committed before the rerun, so the controller reads 5.
            view.ObjectSpace.CommitChanges()
            Accept(Of RecipeExecutionSimpleVC)(app, window, view, "aRecipeExecutionFrom", Sub(p) Return)
            ' 12 - 10 = 2 left of the first product, and 5 of the third taken in.
            Assert.Equal(2.0, FreeStock(app, storage, products(0)))
            Assert.Equal(5.0, FreeStock(app, storage, products(2)))
        End Using
    End Sub

    <Fact>
    Public Sub RecipeWithMaterialsOfTwoStoresIssuesEachMaterialOnce()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim previewed = Previews(window)
            Dim products As New List(Of Products), others As New List(Of Products)
            Dim storage = StockedStorage(app, window, products)
            Dim other = StockedStorage(app, window, others)
            ' An execution of 1, so each component is issued in its per-unit quantity.
            Dim view = RecipeExecution(app, storage, products, 1)
            ' the recipe also takes 2 of the other store's first product and 0.5 of its second
            Dim os = CType(view.ObjectSpace, XPObjectSpace)
            For Each part In {Tuple.Create(0, 2.0), Tuple.Create(1, 0.5)}
                Dim from = os.CreateObject(Of RecipeFrom)()
                from.Recipe = CType(view.CurrentObject, RecipeExecutionSimple).Recipe
                from.Products = os.GetObject(others(part.Item1))
                from.Storage = os.GetObject(other)
                from.QTT = part.Item2
            Next
            os.CommitChanges()
            Accept(Of RecipeExecutionSimpleVC)(app, window, view, "aRecipeExecutionFrom", Sub(p) Return)
            Assert.Empty(dialogs.Messages)
            ' Each storage goes from 12 and 3.5 to 10 and 3; a component issued twice would leave
            ' 8 and 2.5.
            Assert.Equal({10.0, 3.0, 10.0, 3.0}, {FreeStock(app, storage, products(0)), FreeStock(app, storage, products(1)), FreeStock(app, other, others(0)), FreeStock(app, other, others(1))})
        End Using
    End Sub

    ''' <summary>The list the main window's navigation item opens.</summary>
    Friend Shared Function Navigated(ByVal app As XafApplication, ByVal id As String) As DevExpress.ExpressApp.ListView
        ' list stays Nothing if the Executed handler never runs, for instance when no item has
        ' this id.
        Dim list As DevExpress.ExpressApp.ListView = Nothing
        ' A main window is built with SISShowNavigationItemController, and disposed once the list
        ' is captured; the list view is returned after its window is gone.
        Using main = New Window(app, TemplateContext.ApplicationWindow, True, New AlroNix.Module.Win.SISShowNavigationItemController())
            Dim action = main.GetController(Of DevExpress.ExpressApp.SystemModule.ShowNavigationItemController)().ShowNavigationItemAction
            ' The created list view is taken from the show view parameters in Executed, so it is
            ' never shown in the main window.
            AddHandler action.Executed, Sub(s, e) list = CType(e.ShowViewParameters.CreatedView, DevExpress.ExpressApp.ListView)
            action.DoExecute(action.Items.Find(id))
        End Using
        Return list
    End Function

    ''' <summary>
    ''' 5 of the stocked storage's first product ordered, issued from the storage on the order's form
    ''' (aGenerateStorageOutFromOrderIn) and finalized in the order's storage out rows; in the list of
    ''' stored order rows 3 are typed to deliver and the delivery note made (aCreate_DeliveryNoteOutFromStorageORIR).
    ''' </summary>
    Friend Shared Function DeliveredOrderRow(ByVal app As XafApplication, ByVal window As Window) As OrderInRows
        ' This helper stocks its own storage, so each call adds 12 and 3.5 of three new products.
        Dim products As New List(Of Products)
        Dim storage = StockedStorage(app, window, products)
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim order = os.CreateObject(Of OrderInHeader)()
        order.OrderInParameters = os.CreateObject(Of OrderInParameters)()
        order.OrderInParameters.NumberGenerator = Generator(os, "OI" & storage.ShortName)
        order.OrderInParameters.StorageMoveType = MoveType(os, os.GetObject(storage), eMoveType.Sales)
        ' The invoice currency is looked up by short name, so that currency must already exist in
        ' the test database.
        order.OrderInParameters.CurrencyName_Invoice = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        order.CustomersFrom = os.GetObject(storage.CustomersFrom)
        order.Customers = os.CreateObject(Of Customers)()
        order.Customers.FullName = storage.ShortName
        order.Customers.ShipmentOption = os.CreateObject(Of ShipmentOption)()
        order.Customers.QualityOption = os.CreateObject(Of QualityOption)()
        ' The customer gets empty shipment, quality and address objects.
        order.Customers.Address2 = os.CreateObject(Of DevExpress.Persistent.BaseImpl.Address)()
        Dim row = os.CreateObject(Of OrderInRows)()
        row.OrderInHeader = order
        row.Products = os.GetObject(products(0))
        row.QTT = 5
        ' QTT and QTT_Process are both 5, the quantity issued for the order.
        row.QTT_Process = 5
        Dim noteType = os.CreateObject(Of DeliveryNoteOutType)()
        noteType.NumberGenerator = Generator(os, "DN" & storage.ShortName)
        os.CommitChanges()
        Dim view = app.CreateDetailView(os, order)
        window.SetView(view)
        ' The order row is selected in the nested rows list before the action is pressed, so the
        ' issue covers that row.
        CType(view.FindItem("OrderInRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.SetSelection({row})
        ' The popup's current object is set to the stocked storage, to issue from.
        SalesChainTests.Press(Of OrderInVC)(window, "aGenerateStorageOutFromOrderIn", Sub(v) v.CurrentObject = v.ObjectSpace.GetObject(storage))
        Dim outRows = Navigated(app, "StorageOutRows_ListView_Order")
        window.SetView(outRows)
        ' Only this order's storage out rows are selected, so the finalizing touches no other rows
        ' in the list.
        outRows.SetSelection(outRows.CollectionSource.List.Cast(Of StorageOutRows)().Where(Function(r) r.OrderInRows.Oid = row.Oid).ToList())
        Run(Of StorageTransactionsOutVC)(window, outRows, "aSOFinList_Order")
        ' 3 of the 5 issued are delivered; the popup is left with the helper's defaults.
        DeliveredFromList(app, window, "StorageOutRowsInRows_ListView_DeliveryNote_OrderIn", Function(r) r.StorageOutRows.OrderInRows.Oid = row.Oid, 3, noteType, Sub(p) Return)
        Return row
    End Function

    ''' <summary>
    ''' In the navigation's list of storage lines, the quantity is typed to deliver on the line picked
    ''' and the delivery note of the type made (aCreate_DeliveryNoteOutFromStorageORIR); fill sets the
    ''' popup's other choices.
    ''' </summary>
    Private Shared Function DeliveredFromList(ByVal app As XafApplication, ByVal window As Window, ByVal id As String, ByVal pick As Func(Of StorageOutRowsInRows, Boolean), ByVal qtt As Double, ByVal noteType As DeliveryNoteOutType, ByVal fill As Action(Of DeliveryNoteOutfromStorageOutrowsInRowsPopup)) As StorageOutRowsInRows
        Dim stored = Navigated(app, id)
        window.SetView(stored)
        ' Single requires exactly one line in the list to match pick.
        Dim line = stored.CollectionSource.List.Cast(Of StorageOutRowsInRows)().Single(pick)
        ' The quantity to deliver is typed on the line before it is selected and the note is made.
        line.QTT_Will = qtt
        stored.SetSelection({line})
        SalesChainTests.Press(Of DeliveryNoteOutVC)(window, "aCreate_DeliveryNoteOutFromStorageORIR", Sub(v)
                                                                                                      Dim popup = CType(v.CurrentObject, DeliveryNoteOutfromStorageOutrowsInRowsPopup)
                                                                                                      ' The note type and the currency are loaded into the
                                                                                                      ' popup's own object space.
                                                                                                      popup.DeliveryNoteOutType = v.ObjectSpace.GetObject(noteType)
                                                                                                      popup.CurrencyName = v.ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                                                                                                      ' fill runs after the defaults, so a caller can
                                                                                                      ' override them.
                                                                                                      fill(popup)
                                                                                                  End Sub)
        Return line
    End Function

    <Fact>
    Public Sub DeliveryNoteChain_StoredOrderRowsTypedToDeliverBecomeAFinalNoteDeliveredOnTheOrder()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Previews(window)
            ' The order row's storage line has had 3 of its 5 put on a delivery note.
            Dim row = DeliveredOrderRow(app, window)
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim delivered = check.FindObject(Of DeliveryNoteOutRows)(CriteriaOperator.Parse("StorageOutRowsInRows.StorageOutRows.OrderInRows.Oid=?", row.Oid))
                ' The note row holds 3, the storage line counts 3 as delivered, and the line's
                ' typed quantity is back to 0.
                Assert.Equal({3.0, 3.0, 0.0}, {delivered.QTT, delivered.StorageOutRowsInRows.QTT_To_DeliveryOut, delivered.StorageOutRowsInRows.QTT_Will})
                Assert.Equal(3.0, delivered.StorageOutRowsInRows.StorageOutRows.QTT_To_DeliveryOut)
                ' The note is finalized, so it is not editable.
                Assert.False(delivered.DeliveryNoteOutHeader.IsEditable)
                ' The order row itself counts 3 as delivery noted.
                Assert.Equal(3.0, check.GetObjectByKey(Of OrderInRows)(row.Oid).QTT_DeliveryNoted)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' 4 of the stocked storage's first product transferred to a second storage (typed and finalized);
    ''' in the list of transferred storage lines they are typed to deliver and the delivery note made
    ''' with the customer, shipment, quality and address picked in its popup.
    ''' </summary>
    <Fact>
    Public Sub DeliveryNoteChain_TransferredStorageLineTypedToDeliverBecomesAFinalNote()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Previews(window)
            Dim products As New List(Of Products), others As New List(Of Products)
            Dim storage = StockedStorage(app, window, products)
            Dim other = StockedStorage(app, window, others)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim out = os.CreateObject(Of StorageOutHeader)()
            out.Storage = os.GetObject(storage)
            ' StorageTo, with an InventoryTransfer move type, makes this storage out a transfer to
            ' the second storage.
            out.StorageTo = os.GetObject(other)
            out.CustomersFrom = out.Storage.CustomersFrom
            out.StorageMoveType = MoveType(os, out.Storage, eMoveType.InventoryTransfer)
            Dim noteType = os.CreateObject(Of DeliveryNoteOutType)()
            noteType.NumberGenerator = Generator(os, "DN" & storage.ShortName)
            Dim customer = os.CreateObject(Of Customers)()
            customer.FullName = storage.ShortName
            Dim shipment = os.CreateObject(Of ShipmentOption)(), quality = os.CreateObject(Of QualityOption)()
            Dim address = os.CreateObject(Of DevExpress.Persistent.BaseImpl.Address)()
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, out)
            out.row_OutMode = eOutMode.eProducts
            out.row_StorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage.Oid=? and Products.Oid=?", storage.Oid, products(0).Oid))
            ' 4 of the 12 of the first product are transferred.
            out.row_QTT_Will = 4
            Run(Of StorageTransactionsOutVC)(window, view, "aToTable_StorageOut")
            Run(Of StorageTransactionsOutVC)(window, view, "aFinalize_StorageOut")
            ' The transferred line is picked by its storage out header, and all 4 are typed to
            ' deliver.
            Dim line = DeliveredFromList(app, window, "StorageOutRowsInRows_ListView_DeliveryNote_Transfer", Function(r) r.StorageOutRows.StorageOutHeader.Oid = out.Oid, 4, noteType,
                Sub(p)
                    ' The popup's choices are loaded through the popup's session by Oid, because
                    ' they were committed in os.
                    p.Customers = p.Session.GetObjectByKey(Of Customers)(customer.Oid)
                    p.ShipmentOption = p.Session.GetObjectByKey(Of ShipmentOption)(shipment.Oid)
                    p.QualityOption = p.Session.GetObjectByKey(Of QualityOption)(quality.Oid)
                    p.TransportAddress = p.Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.Address)(address.Oid)
                End Sub)
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim delivered = check.FindObject(Of DeliveryNoteOutRows)(CriteriaOperator.Parse("StorageOutRowsInRows.Oid=?", line.Oid))
                ' The note row and the storage line both count the 4.
                Assert.Equal({4.0, 4.0}, {delivered.QTT, delivered.StorageOutRowsInRows.QTT_To_DeliveryOut})
                Assert.Equal(customer.Oid, delivered.DeliveryNoteOutHeader.Customers.Oid)
            End Using
        End Using
    End Sub

    ''' <summary>The note made by DeliveredOrderRow, in the object space.</summary>
    Private Shared Function DeliveryNote(ByVal os As XPObjectSpace, ByVal row As OrderInRows) As DeliveryNoteOutHeader
        ' The header of the first note row found for the order row; if no row matches, the call
        ' fails on Nothing.
        Return os.FindObject(Of DeliveryNoteOutRows)(CriteriaOperator.Parse("StorageOutRowsInRows.StorageOutRows.OrderInRows.Oid=?", row.Oid)).DeliveryNoteOutHeader
    End Function

    ''' <summary>The finalized notes list the navigation opens, with the note made by DeliveredOrderRow selected.</summary>
    Private Shared Function FinalizedNotesSelecting(ByVal app As XafApplication, ByVal row As OrderInRows) As DevExpress.ExpressApp.ListView
        ' The note is read in a separate object space, so the list's own object is found again by
        ' Oid.
        Dim note = DeliveryNote(TestDatabase.NewObjectSpace(app), row)
        Dim notes = Navigated(app, "DeliveryNoteOutHeader_ListView_NonEditable")
        ' Single requires the note to be in the finalized list exactly once.
        notes.SetSelection({notes.CollectionSource.List.Cast(Of DeliveryNoteOutHeader)().Single(Function(h) h.Oid = note.Oid)})
        Return notes
    End Function

    ''' <summary>What the storage line of the order row, its storage out row and the order row count as delivered.</summary>
    Private Shared Function Delivered(ByVal app As XafApplication, ByVal row As OrderInRows) As Double()
        Using check = TestDatabase.NewObjectSpace(app)
            Dim line = check.FindObject(Of StorageOutRowsInRows)(CriteriaOperator.Parse("StorageOutRows.OrderInRows.Oid=?", row.Oid))
            ' The storage line's delivered count, its storage out row's, and the order row's, in
            ' that order.
            Return {line.QTT_To_DeliveryOut, line.StorageOutRows.QTT_To_DeliveryOut, line.StorageOutRows.OrderInRows.QTT_DeliveryNoted}
        End Using
    End Function

    <Fact>
    Public Sub DeliveryNoteStornoInTheFinalizedNotesListTakesItsQuantityBackFromTheStorageLineAndTheOrderRow()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Previews(window)
            Dim row = DeliveredOrderRow(app, window)
            ' The storno runs on the finalized notes list with this note selected.
            Run(Of DeliveryNoteOutVC)(window, FinalizedNotesSelecting(app, row), "aStorno_DeliveryNoteOut")
            Assert.Empty(dialogs.Messages)
            ' The note is marked as storno, and all three delivered counts drop from 3 back to 0.
            Assert.True(DeliveryNote(TestDatabase.NewObjectSpace(app), row).IsStorno)
            Assert.Equal({0.0, 0.0, 0.0}, Delivered(app, row))
        End Using
    End Sub

    <Fact>
    Public Sub DeliveryNoteReopenedForEditKeepsTheOrderRowsDeliveredQuantityWithItsRowsAddedAndDeleted()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Previews(window)
            Dim row = DeliveredOrderRow(app, window)
            ' Back to edit makes the note editable again; its rows are then changed in a detail
            ' view.
            Run(Of DeliveryNoteOutVC)(window, FinalizedNotesSelecting(app, row), "aBackToEdit_DeliveryNoteOut")
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim note = DeliveryNote(os, row)
            Dim view = app.CreateDetailView(os, note)
            window.SetView(view)
            ' one more of the note's storage line typed in and added, then the note's row deleted
            note.row_StorageOutRowsInRows = note.DeliveryNoteOutRows(0).StorageOutRowsInRows
            note.row_QTT = 1
            Run(Of DeliveryNoteOutVC)(window, view, "aTotable_DeliveryNoteOut")
            ' 3 + 1 = 4 is counted on the line, its storage out row and the order row.
            Assert.Equal({4.0, 4.0, 4.0}, Delivered(app, row))
            Dim rows = CType(view.FindItem("DeliveryNoteOutRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' With the first of the note's rows selected and deleted, all three counts return to
            ' 0.
            rows.SetSelection({rows.CollectionSource.List(0)})
            Run(Of DeliveryNoteOutVC)(window, view, "aTotableD_DeliveryNoteOut")
            Assert.Empty(dialogs.Messages)
            Assert.Equal({0.0, 0.0, 0.0}, Delivered(app, row))
        End Using
    End Sub
End Class
