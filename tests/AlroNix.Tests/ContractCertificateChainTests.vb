' Drives the program's own controllers end to end against the test database: each test builds its
' data in an object space and commits it, puts a detail or list view into a window the application
' creates, and runs controller actions by their ids. Results are always read back through a fresh
' object space, so only what the actions committed is checked, never what the working object space
' still holds in memory. Each name gets a letter plus eight hex digits of a new Guid, so rows from
' earlier runs cannot satisfy a query by name. The recorded dialog messages are cleared before
' every test. The reset test flags a company as default and clears the flag again in its Finally
' block; the last test runs that whole reset test first and then checks what the reset left
' behind.
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module

''' <summary>
''' The certificate of contract (completion certificate) of a signed payables contract and the
''' query of reinvoiced registry rows, through the program's own controllers on the views of a
''' window the application makes.
''' </summary>
Public Class ContractCertificateChainTests
    ''' <summary>
    ''' The dialog recorder whose messages the constructor clears; xUnit builds a new instance of
    ''' the class for every Fact, so each test starts with no recorded messages.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        ' Runs before each test, so a message left over from an earlier test cannot be mistaken
        ' for one raised by the current test.
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>A signed payables contract of a new company whose template numbers and prints certificates, with rows of 2 x 1500 and 3 x 1000 HUF.</summary>
    Private Shared Function SignedContract(ByVal os As XPObjectSpace, ByVal name As String) As Contracts
        ' Builds and commits a whole graph in the given object space: a payables template that
        ' carries a number generator and report data, a signed contract with its own companies,
        ' and two rows sharing one unit. The rows total 2 x 1500 + 3 x 1000 = 6000 HUF, the amount
        ' the recalculation test expects.
        Dim template = os.CreateObject(Of ContractTemplate)()
        template.PartnerType = ePartnerType.ePayabels
        ' Gives the template its own generator, so finalizing a certificate of this contract
        ' produces a document number that can then be asserted on.
        template.COC_NumberGenerator = Generator(os, name)
        ' Gives the template report data named after the run, which is what lets the print action
        ' produce a preview. The no-report test clears this value.
        template.COC_ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = name}
        Dim contract = os.CreateObject(Of Contracts)()
        contract.ContractTemplate = template
        contract.ShortName = name
        contract.CustomersFrom = os.CreateObject(Of CustomersFrom)()
        contract.CustomersFrom.FullName = name
        contract.Customers = os.CreateObject(Of Customers)()
        contract.Customers.FullName = name
        ' Only a signed contract is used by the certificate chain, so the state is set before the
        ' commit.
        contract.State = State.Signed
        Dim unit = os.CreateObject(Of Units)()
        unit.ShortName = "db" & name
        ' Item1 is the quantity and Item2 the net unit price. ShortName becomes the run's name
        ' followed by the price, for example the name then "1500".
        For Each typed In {Tuple.Create(2.0, 1500.0), Tuple.Create(3.0, 1000.0)}
            Dim row = os.CreateObject(Of ContractRows)()
            row.Contracts = contract
            row.ShortName = name & typed.Item2
            row.Units = unit
            ' Each row copies the contract's own currency, so the rows and the contract never
            ' differ in currency.
            row.CurrencyName = contract.CurrencyName
            row.DateExecution = Today
            row.QTT = typed.Item1
            row.NettoPriceHUF = typed.Item2
        Next
        ' Commits so that other object spaces, which fetch the contract with GetObject or
        ' GetObjectByKey, can see the whole graph.
        os.CommitChanges()
        Return contract
    End Function

    <Fact>
    Public Sub CertificateChain_RowsOfASignedContractAreFinalizedRecalculatedPrintedAndCancelled()
        ' A plain view window that is not the main window. The controllers that Run invokes work
        ' on the views placed into it.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' Collects what gets previewed from this window. After the print, exactly one entry is
            ' expected: the filter on the certificate's document number.
            Dim previewed = Previews(window)
            Dim name As String = "C" & Guid.NewGuid().ToString("N").Substring(0, 8)
            ' The contract is committed in its own object space and later brought into the
            ' certificate's space with GetObject, because objects cannot be shared between object
            ' spaces.
            Dim contract = SignedContract(TestDatabase.NewObjectSpace(app), name)
            ' A new certificate typed in its detail view: the contract, the execution date and a row per contract row.
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim coc = os.CreateObject(Of CertificateofContractHeader)()
            ' The detail view is created and placed in the window before its fields are filled, so
            ' the assignments happen while the view and its controllers are live, as they do when
            ' a user types.
            Dim view = app.CreateDetailView(os, "CertificateofContractHeader_DetailView", True, coc)
            window.SetView(view)
            coc.Contracts = os.GetObject(contract)
            coc.DateExecution = Today
            ' Adds one certificate row per contract row, which gives the two rows asserted after
            ' finalization.
            For Each r As ContractRows In coc.Contracts.ContractRows
                Dim row = os.CreateObject(Of CertificateofContractRows)()
                row.CertificateofContractHeader = coc
                row.ContractRows = r
            Next
            ' Finalizing must commit the certificate, make it non-editable and number it. The
            ' checks below read all three through a new object space.
            Run(Of CertificateOfContractVC)(window, view, "aFinalCOC")
            Dim number As String
            Using check = TestDatabase.NewObjectSpace(app)
                Dim saved = check.GetObjectByKey(Of CertificateofContractHeader)(coc.Oid)
                Assert.False(saved.IsEditable)
                number = saved.DocumentNumber
                Assert.False(String.IsNullOrEmpty(number))
                Assert.Equal(2, saved.CertificateofContractRows.Count)
            End Using

            ' The finalized certificates' list: recalculate, print, cancel; a cancelled one is not made editable again.
            Dim los = TestDatabase.NewObjectSpace(app)
            ' The list of non-editable certificates uses its own object space (los), so the
            ' selection has to be the certificate fetched into that space.
            Dim list = app.CreateListView("CertificateofContractHeader_ListView_NotEditable", app.CreateCollectionSource(los, GetType(CertificateofContractHeader), "CertificateofContractHeader_ListView_NotEditable"), True)
            window.SetView(list)
            list.SetSelection({los.GetObject(coc)})
            ' Recalculation from the contract rows must store 2 x 1500 + 3 x 1000 = 6000 as
            ' AmountHUF.
            Run(Of CertificateOfContractVC)(window, list, "aRecalculateCOC")
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(6000.0, check.GetObjectByKey(Of CertificateofContractHeader)(coc.Oid).AmountHUF)
            End Using
            ' The order of these actions matters: print first, then cancel, and only then try to
            ' make the certificate editable, which must not succeed on a cancelled certificate.
            For Each id In {"aPrintCertificateOfContract", "aStornoCOC", "aMakeEditableCOC"}
                Run(Of CertificateOfContractVC)(window, list, id)
            Next
            ' The print must have previewed exactly once, filtered by the number that finalization
            ' assigned.
            Assert.Equal({"[CertificateofContractHeader.DocumentNumber] = '" & number & "'"}, previewed)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim saved = check.GetObjectByKey(Of CertificateofContractHeader)(coc.Oid)
                Assert.True(saved.IsStorno)
                Assert.False(saved.IsEditable)
                ' Cancelling must clear the contract-row link on every certificate row, so those
                ' contract rows become free again.
                Assert.All(saved.CertificateofContractRows.Cast(Of CertificateofContractRows)(), Sub(r) Assert.Null(r.ContractRows))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CertificateOfATemplateWithoutReportIsNotPrintedAndANewRowsFormOpensBeforeItsHeader()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim previewed = Previews(window)
            Dim name As String = "C" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim contract = SignedContract(os, name)
            ' Removes the template's report data before anything is committed, so the certificate
            ' below belongs to a template that has nothing to print.
            contract.ContractTemplate.COC_ReportData = Nothing
            Dim coc = os.CreateObject(Of CertificateofContractHeader)()
            coc.Contracts = contract
            coc.DateExecution = Today
            ' Stored as non-editable so that the certificate appears in the list of finalized
            ' certificates without running the finalize action.
            coc.IsEditable = False
            os.CommitChanges()
            Dim list = app.CreateListView("CertificateofContractHeader_ListView_NotEditable", app.CreateCollectionSource(os, GetType(CertificateofContractHeader), "CertificateofContractHeader_ListView_NotEditable"), True)
            window.SetView(list)
            list.SetSelection({coc})
            ' With no report data on the template, printing must preview nothing.
            Run(Of CertificateOfContractVC)(window, list, "aPrintCertificateOfContract")
            Assert.Empty(previewed)
            Dim ros = TestDatabase.NewObjectSpace(app)
            ' A new certificate row with no header, shown in its own window. The registry action
            ' must already be active on it.
            Dim row = Show(app, app.CreateDetailView(ros, "CertificateofContractRows_DetailView", True, ros.CreateObject(Of CertificateofContractRows)()))
            Assert.True(row.GetController(Of CertificateOfContractVC)().Actions("aViewRegistry_COC").Active)
        End Using
    End Sub

    <Fact>
    Public Sub RRFCQuery_ListsTheRegistryRowsReinvoicedOnAFinalizedInvoiceOfItsCompany()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim name As String = "Q" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim own = os.CreateObject(Of CustomersFrom)()
            own.FullName = name
            Dim registry = os.CreateObject(Of RegistryHeader)()
            registry.CustomersFrom = own
            registry.DocumentNumber = name
            ' Three controlling rows reinvoiced: on a finalized invoice, on one still edited, and (the same) on the finalized one.
            Dim rows As New List(Of RegistryRowsFinancialControlling)
            ' Builds one invoice per pass: the first pass makes a finalized invoice (not
            ' editable), the second an invoice still being edited.
            For Each finalized In {True, False}
                Dim invoice = os.CreateObject(Of InvoiceHeader)()
                invoice.IsEditable = Not finalized
                ' Each invoice is reached through a contract row whose invoice row belongs to it.
                ' A registry row points at that contract row as the reinvoice.
                Dim reinvoiced = os.CreateObject(Of ContractRows)()
                reinvoiced.ShortName = name
                reinvoiced.InvoiceRows = os.CreateObject(Of InvoiceRows)()
                reinvoiced.InvoiceRows.InvoiceHeader = invoice
                ' Two registry rows go to the finalized invoice and one to the edited invoice.
                ' Amount counts up from 1, giving 1 and 2 on the finalized invoice and 3 on the
                ' edited one.
                For i = 1 To If(finalized, 2, 1)
                    Dim row = os.CreateObject(Of RegistryRowsFinancialControlling)()
                    row.RegistryHeader = registry
                    row.ReInvoice_ContractRows = reinvoiced
                    row.Amount = rows.Count + 1
                    rows.Add(row)
                Next
            Next
            ' The query is limited to the company that owns the registry, so rows of any other
            ' company in the database are out of scope.
            Dim query = os.CreateObject(Of RRFCQueryHeader)()
            query.CustomersFrom = own
            query.ShortName = name
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "RRFCQueryHeader_DetailView", True, query)
            ' Run twice: the second run replaces the first run's rows.
            Run(Of RRFCQueryVC)(window, view, "aQueryRRFC")
            ' If the second run added to the first run's rows instead of replacing them, the
            ' amounts would read 1, 1, 2, 2 rather than 1, 2.
            Run(Of RRFCQueryVC)(window, view, "aQueryRRFC")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim found = check.GetObjectByKey(Of RRFCQueryHeader)(query.Oid).RRFCQueryRows.Cast(Of RRFCQueryRows)().ToList()
                ' Amount 3 must be missing, because its invoice is still editable; 1 and 2 must
                ' each appear once.
                Assert.Equal({1.0, 2.0}, found.Select(Function(r) r.RegistryRowsFinancialControlling.Amount).OrderBy(Function(a) a).ToArray())
                Assert.All(found, Sub(r) Assert.Equal(registry.Oid, r.RegistryHeader.Oid))
                ' rows(0) was created on the finalized invoice, so every row found must carry that
                ' invoice row.
                Assert.All(found, Sub(r) Assert.Equal(rows(0).ReInvoice_ContractRows.InvoiceRows.Oid, r.InvoiceRows.Oid))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PDACollectionChain_RowsInsertedAndOneDeletedAreLocatedIntoTheStorageLocationsOnceReady()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim name As String = "P" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = name
            Dim shelf = os.CreateObject(Of StorageLocation)()
            shelf.Storage = storage
            shelf.ShortName = name
            Dim products As New List(Of Products)
            ' Two products, each with 10 free units in the storage, so the rows typed in the popup
            ' have stock behind them.
            For i = 1 To 2
                products.Add(os.CreateObject(Of Products)())
                products(i - 1).ShortName = name & i
                Dim stock = os.CreateObject(Of StorageComputed)()
                stock.Storage = storage
                stock.Products = products(i - 1)
                stock.QTTFree = 10
            Next
            Dim header = os.CreateObject(Of StoragePDACollectionHeader)()
            ' A location-in collection whose parameters carry a number generator of their own.
            header.StorageCollectionType = eStoragePDACollectionType.eIsLocationIn
            header.StoragePDAParameters = os.CreateObject(Of StoragePDAParameters)()
            header.StoragePDAParameters.NumberGenerator = Generator(os, name)
            os.CommitChanges()
            ' Rows typed in the insert popup: 4 of the first product, 3 of the second, 1 more of the first deleted again.
            Dim view = app.CreateDetailView(os, "StoragePDACollectionHeader_DetailView", True, header)
            window.SetView(view)
            ' Item1 is an index into products and Item2 the quantity: 4 of the first product, 3 of
            ' the second, and 1 of the first, which is deleted again below.
            For Each typed In {Tuple.Create(0, 4.0), Tuple.Create(1, 3.0), Tuple.Create(0, 1.0)}
                ' AcceptPopup must report that the popup was accepted for each of the three rows.
                Assert.True(AcceptPopup(Of StoragePDACollectionHeaderVC)(app, window, "aInsertStoragePDARows", Sub(v)
                                                                                                                 Dim row = CType(v.CurrentObject, StoragePDACollectionRows)
                                                                                                                 row.Products = v.ObjectSpace.GetObject(products(typed.Item1))
                                                                                                                 row.QTT = typed.Item2
                                                                                                             End Sub))
            Next
            ' Reloads the working object space so that the header's row collection includes the
            ' rows saved through the popups.
            os.Refresh()
            Dim rows = CType(view.FindItem("StoragePDACollectionRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' The row with quantity 1 is the only one of its kind, so selecting by quantity
            ' selects exactly the row to delete.
            rows.SetSelection(header.StoragePDACollectionRows.Cast(Of StoragePDACollectionRows)().Where(Function(r) r.QTT = 1).ToList())
            Run(Of StoragePDACollectionHeaderVC)(window, view, "aDeleteStoragePDARows")
            Assert.Equal({3.0, 4.0}, header.StoragePDACollectionRows.Cast(Of StoragePDACollectionRows)().Select(Function(r) r.QTT).OrderBy(Function(q) q).ToArray())

            ' Posting before the PDA has located the rows is refused; once ready, the rows go into the shelf.
            Dim list = app.CreateListView("StoragePDACollectionHeader_ListView", app.CreateCollectionSource(os, GetType(StoragePDACollectionHeader), "StoragePDACollectionHeader_ListView"), True)
            window.SetView(list)
            list.SetSelection({header})
            ' While the rows have no storage location and the header is not ready, the locate
            ' action must not accept the selected header.
            Assert.False(window.GetController(Of StoragePDACollectionHeaderVC)().Actions("aLocatePDACollectionIn").SelectionFits(list))
            For Each r As StoragePDACollectionRows In header.StoragePDACollectionRows
                r.StorageLocation = shelf
            Next
            ' Marks the header ready and commits it together with the shelf assigned to every row;
            ' only then may the rows be located.
            header.StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eReady
            os.CommitChanges()
            ' Selects the header again after the commit, so the action sees the current state.
            list.SetSelection({header})
            Run(Of StoragePDACollectionHeaderVC)(window, list, "aLocatePDACollectionIn")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim located = check.GetObjects(Of StorageComputedLocations)(CriteriaOperator.Parse("StorageLocation.Oid=?", shelf.Oid))
                ' The shelf must hold exactly the two remaining quantities, 3 and 4, and the
                ' header must have moved to closed.
                Assert.Equal({3.0, 4.0}, located.Select(Function(l) l.QTT).OrderBy(Function(q) q).ToArray())
                Assert.Equal(eStoragePDACollectionHeaderStatus.eClosed, check.GetObjectByKey(Of StoragePDACollectionHeader)(header.Oid).StoragePDACollectionHeaderStatus)
                ' the popup's own row, only copied, is not saved
                Assert.Equal(2, check.GetObjects(Of StoragePDACollectionRows)(CriteriaOperator.Parse("Products.ShortName Like ?", name & "%")).Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ProductFinderChain_ProductsPickedInTheFinderBecomeRowsOfTheOrder()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim name As String = "F" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim products As New List(Of Products)
            For i = 1 To 2
                products.Add(os.CreateObject(Of Products)())
                products(i - 1).ShortName = name & i
            Next
            Dim order = os.CreateObject(Of OrderInHeader)()
            order.OrderInParameters = os.CreateObject(Of OrderInParameters)()
            order.OrderInParameters.ShortName = name
            order.OrderInParameters.NumberGenerator = Generator(os, name)
            ' Looks up the HUF currency by short name. This relies on the database holding a
            ' currency with that short name; without it the parameters get no currency.
            order.OrderInParameters.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            order.OrderInParameters.CurrencyName_Invoice = order.OrderInParameters.CurrencyName
            order.Customers = os.CreateObject(Of Customers)()
            order.Customers.FullName = name
            os.CommitChanges()
            Dim orderView = app.CreateDetailView(os, "OrderInHeader_DetailView", True, order)
            window.SetView(orderView)
            orderView.FindItem("row_Products").CreateControl() ' the row entry editor that adding a row focuses
            ' The finder popup: the first product picked twice, the second once, then OK.
            Dim action = CType(window.GetController(Of OrderInVC)().Actions("aProductFinder"), DevExpress.ExpressApp.Actions.PopupWindowShowAction)
            ' The DialogController is passed into the popup window so that action.Accept can run
            ' the popup's OK path on it.
            Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
            Dim popup = app.CreateWindow(TemplateContext.PopupWindow, {dialog}, False)
            popup.SetView(action.GetPopupWindowParams().View)
            Dim finder = CType(popup.View, DetailView)
            Dim choice = CType(finder.FindItem("ProductSelect"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' Picks the first product twice and the second once. The expected order rows are
            ' therefore quantity 2 and quantity 1.
            For Each picked In {0, 0, 1}
                ' Selects in the finder's choice list the entry whose product is the picked one,
                ' then moves it to the table.
                choice.SetSelection(choice.CollectionSource.List.Cast(Of ProductSelect)().Where(Function(p) p.Products.Oid = products(picked).Oid).ToList())
                Run(Of ProductFinderVC)(popup, finder, "aToTableProductFinder")
            Next
            ' Accepting must succeed and turn the table into rows of the order.
            Assert.True(action.Accept(popup, dialog))
            Using check = TestDatabase.NewObjectSpace(app)
                ' ToDictionary throws on a duplicate key, so this line also proves that the order
                ' has a single row per product.
                Dim rows = check.GetObjectByKey(Of OrderInHeader)(order.Oid).OrderInRows.Cast(Of OrderInRows)().ToDictionary(Function(r) r.Products.ShortName, Function(r) r.QTT)
                Assert.Equal(2.0, rows(name & "1"))
                Assert.Equal(1.0, rows(name & "2"))
                ' After the accept, no selection entries may remain under the order's key.
                Assert.Equal(0, check.GetObjects(Of ProductSelected)(CriteriaOperator.Parse("MasterKey=?", order.Oid)).Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ResetStorageForTest_ReplacesTheStorageDocumentsWithFiveStorageInsOfTheDefaultCompanysStorage()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim name As String = "R" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim storage = os.CreateObject(Of Storage)()
            storage.ShortName = name
            storage.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            storage.CustomersFrom.FullName = name
            ' The reset works on the storage of the default company, so this storage's company is
            ' made default for the duration of the test.
            storage.CustomersFrom.IsDefault = True
            ' Separate generators for documents in and out, each given a distinct name through its
            ' prefix letter.
            storage.NumberGeneratorIn = Generator(os, "I" & name)
            storage.NumberGeneratorOut = Generator(os, "O" & name)
            ' One move type each for inventory in and inventory out, so the reset has a move type
            ' for both directions in this storage.
            For Each type In {eMoveType.InventoryIN, eMoveType.InventoryOUT}
                Dim move = os.CreateObject(Of StorageMoveType)()
                move.Storage = storage
                move.MoveType = type
            Next
            Dim parameters = os.CreateObject(Of OrderInParameters)()
            parameters.CustomersFrom = storage.CustomersFrom
            parameters.NumberGenerator = Generator(os, "K" & name)
            os.CreateObject(Of Products)().ShortName = name
            os.CreateObject(Of Customers)().FullName = name
            os.CommitChanges()
            ' Try/Finally makes sure the default flag is cleared even when an assertion fails.
            Try
                ' Runs the reset action on a new ResetObjects detail view.
                Run(Of AlroNix.Module.Win.StorageOperation_VC)(window, app.CreateDetailView(os, "ResetObjects_DetailView", True, os.CreateObject(Of AlroNix.Module.Win.ResetObjects)()), "aResetStorageForTest")
                Using check = TestDatabase.NewObjectSpace(app)
                    Dim ins = check.GetObjects(Of StorageInHeader)(Nothing).ToList()
                    ' The queries have no criteria, so they count across the whole database: after
                    ' the reset there must be exactly five storage-ins, all of this storage, with
                    ' 104 rows between them.
                    Assert.Equal(5, ins.Count)
                    Assert.All(ins, Sub(i) Assert.Equal(storage.Oid, i.Storage.Oid))
                    Assert.Equal(104, ins.Sum(Function(i) i.StorageInRows.Count))
                    ' Single throws unless exactly one document exists, so the reset must leave
                    ' one storage-out and one order-in, each tied to this storage or its company.
                    Assert.Equal(storage.Oid, check.GetObjects(Of StorageOutHeader)(Nothing).Single().Storage.Oid)
                    Assert.Equal(storage.CustomersFrom.Oid, check.GetObjects(Of OrderInHeader)(Nothing).Single().CustomersFrom.Oid)
                End Using
            Finally
                ' the other tests' documents take no default company
                storage.CustomersFrom.IsDefault = False
                ' Commits the cleared flag, so later tests find this company no longer default.
                os.CommitChanges()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ResetStorageForTest_KeepsOneStockRecordPerProductAndEmptiesThePDACollections()
        ' Commits a PDA collection header first, so that there is something for the reset to
        ' remove.
        Using app = LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim pda = os.CreateObject(Of StoragePDACollectionHeader)()
            pda.StoragePDAParameters = os.CreateObject(Of StoragePDAParameters)()
            pda.StoragePDAParameters.NumberGenerator = Generator(os, "P" & Guid.NewGuid().ToString("N").Substring(0, 8))
            os.CommitChanges()
        End Using
        ' Runs the whole reset test, including its own assertions and the Finally that clears the
        ' default company.
        ResetStorageForTest_ReplacesTheStorageDocumentsWithFiveStorageInsOfTheDefaultCompanysStorage()
        Using app = LoggedOnApplication(), check = TestDatabase.NewObjectSpace(app)
            ' The reset must leave no PDA collection headers anywhere in the database.
            Assert.Empty(check.GetObjects(Of StoragePDACollectionHeader)(Nothing))
            ' Grouped by product, every group must hold exactly one stock record, so no product
            ' keeps two.
            Assert.All(check.GetObjects(Of StorageComputed)(Nothing).GroupBy(Function(c) c.Products.Oid), Sub(g) Assert.Single(g))
        End Using
    End Sub
End Class
