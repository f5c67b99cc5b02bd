' Checks reinvoicing from end to end. An invoice is typed with two controlling rows of 6000 and
' 4000 HUF, and both rows are flagged for direct reinvoicing to the customer of a new contract.
' The reinvoice list is then opened through the navigation controller, and the reinvoice popup is
' accepted for the invoice's rows. The result is read back in a fresh object space. Both rows must
' point at one and the same new contract row, which sits on the chosen contract and carries the
' popup's final amount.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports AlroNix.Module

''' <summary>
''' The reinvoicing that the RRFC query reads: a registry's controlling rows, listed by their
''' navigation item, put on one new row of the buyer's contract by the reinvoice popup (RegistryVC).
''' </summary>
Public Class RRFCChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    <Fact>
    Public Sub ReinvoiceListOfTheNavigationPutsTheSelectedRowsOnOneNewContractRow()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New RegistryChainTests.Books(TestDatabase.NewObjectSpace(app))
            Dim registry = RegistryChainTests.TypedInvoice(app, window, books)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim contract = os.CreateObject(Of Contracts)()
            contract.ContractTemplate = os.CreateObject(Of ContractTemplate)()
            contract.CustomersFrom = os.GetObject(books.Type.CustomersFrom)
            contract.Customers = os.CreateObject(Of Customers)()
            contract.ShortName = books.Prefix
            Dim pay = os.CreateObject(Of PaymentOption)()
            ' Every controlling row of the invoice is marked for direct reinvoicing to the
            ' contract's customer, with the first controlling number as the reason. The same
            ' object space commits these rows together with the contract and the payment option,
            ' so the popup can fetch all of them by key.
            For Each row As RegistryRowsFinancialControlling In os.GetObject(registry).RegistryRowsFinancialControlling
                row.IsReInvoice = True
                row.ReInvoiceMode = eReinvoiceMode.eDirect
                row.ReInvoice_Customers = contract.Customers
                row.ReInvoiceReason = os.GetObject(books.Controlling(0))
            Next
            os.CommitChanges()
            Dim id = "RegistryRowsFinancialControlling_ListView_Reinvoice_InDetail"
            Dim list As DevExpress.ExpressApp.ListView = Nothing
            Using main = New Window(app, TemplateContext.ApplicationWindow, True, New AlroNix.Module.Win.SISShowNavigationItemController())
                Dim action = main.GetController(Of ShowNavigationItemController)().ShowNavigationItemAction
                ' The created list view can only be reached from the action's Executed event, so
                ' the handler keeps it. The main window that ran the navigation is disposed, and
                ' the list is then shown in the test's own view window.
                AddHandler action.Executed, Sub(s, e) list = CType(e.ShowViewParameters.CreatedView, DevExpress.ExpressApp.ListView)
                action.DoExecute(action.Items.Find(id))
            End Using
            window.SetView(list)
            ' The list reads the shared database, so only this invoice's rows are selected, which
            ' is two rows here.
            list.SetSelection(list.CollectionSource.List.Cast(Of RegistryRowsFinancialControlling)().Where(Function(r) r.RegistryHeader.Oid = registry.Oid).ToList())
            Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aCreateReInvoiceContractRow", Sub(v)
                                                                                                  Dim p = CType(v.CurrentObject, RegistryRowsFinancialControlling_ReInvoicePopupWindow)
                                                                                                  p.Contracts = v.ObjectSpace.GetObject(contract)
                                                                                                  p.DateExecution = Today
                                                                                                  p.PaymentOption = v.ObjectSpace.GetObject(pay)
                                                                                                  p.FinalAmount = 11500
                                                                                                  p.ShortName = "Reinvoiced"
                                                                                                  p.VAT = v.ObjectSpace.GetObject(books.VAT)
                                                                                              End Sub))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim made = check.GetObjectByKey(Of RegistryHeader)(registry.Oid).RegistryRowsFinancialControlling.Cast(Of RegistryRowsFinancialControlling)().Select(Function(r) r.ReInvoice_ContractRows).ToList()
                Assert.Equal(2, made.Count)
                ' Both controlling rows must hold the same contract row object, so the popup
                ' writes one row and not one per selection. Its 11500 is the popup's final amount,
                ' not the 6000 + 4000 of the rows.
                Assert.Same(made(0), made(1))
                Assert.Equal(contract.Oid, made(0).Contracts.Oid)
                Assert.Equal(11500.0, made(0).NettoPriceHUF)
            End Using
        End Using
    End Sub
End Class
