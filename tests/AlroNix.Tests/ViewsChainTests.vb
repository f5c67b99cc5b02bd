Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module
Imports R = AlroNix.Tests.RegistryChainTests

''' <summary>
''' The database views of the read-only classes (006 Views.sql, made by the module updater): the
''' registry booking list's rows ticked ready and booked, and the lists the other jobs read.
''' </summary>
Public Class ViewsChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>Opens the list view in the window (its controllers set its filter) and returns its objects that pass the test.</summary>
    Private Shared Function ListRows(Of T)(ByVal app As XafApplication, ByVal window As Window, ByVal viewId As String, ByVal test As Func(Of T, Boolean)) As DevExpress.ExpressApp.ListView
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim list = app.CreateListView(viewId, app.CreateCollectionSource(os, GetType(T), viewId), True)
        window.SetView(list)
        list.SetSelection(list.CollectionSource.List.Cast(Of T)().Where(test).Cast(Of Object)().ToArray())
        Return list
    End Function

    <Fact>
    Public Sub BookingList_RowsOfTheInvoiceOnItsBookingStepAreTickedReadyLeaveTheListAndAreBooked()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New R.Books(TestDatabase.NewObjectSpace(app))
            Dim registry = R.TypedInvoice(app, window, books)
            Dim ours As Func(Of GLAccountRowsforBookEntry, Boolean) = Function(r) r.RegistryHeader IsNot Nothing AndAlso r.RegistryHeader.Oid = registry.Oid
            ' On its first step (not ready for import) the invoice is not in the booking list.
            Using lists = app.CreateWindow(TemplateContext.View, Nothing, False)
                Assert.Empty(ListRows(app, lists, "GLAccountRowsforBookEntry_ListView", ours).SelectedObjects)
            End Using
            R.ToBookingStep(app, window, registry)

            ' Its two VAT rows and two controlling rows are listed; only the VAT rows are ticked first.
            Dim list = ListRows(app, window, "GLAccountRowsforBookEntry_ListView", ours)
            Assert.Equal({4000.0, 6000.0, 6350.0, 6350.0}, list.SelectedObjects.Cast(Of GLAccountRowsforBookEntry)().Select(Function(r) r.AmountHUF).OrderBy(Function(a) a).ToArray())
            list = ListRows(app, window, "GLAccountRowsforBookEntry_ListView", Function(r As GLAccountRowsforBookEntry) ours(r) AndAlso r.GLRowsTypeVAT = eGLRowsTypeVAT.eVATRow)
            Run(Of BookEntryVC)(window, list, "aGLAccountsReadyforBookEntry")
            ' Booking now stops at the controlling rows that are not ready, which stay in the list.
            R.RunOnList(Of BookEntryVC)(app, window, "RegistryHeader_ListView_GLAccounts", GetType(RegistryHeader), {registry}, "aBookEntryPayables")
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Contains("nettó sora", check.GetObjectByKey(Of RegistryHeader)(registry.Oid).F_BookEntryErrorString)
            End Using
            list = ListRows(app, window, "GLAccountRowsforBookEntry_ListView", ours)
            Assert.Equal({"row 0", "row 1"}, list.SelectedObjects.Cast(Of GLAccountRowsforBookEntry)().Select(Function(r) r.Note1).OrderBy(Function(n) n).ToArray())
            Run(Of BookEntryVC)(window, list, "aGLAccountsReadyforBookEntry")
            Using lists = app.CreateWindow(TemplateContext.View, Nothing, False)
                Assert.Empty(ListRows(app, lists, "GLAccountRowsforBookEntry_ListView", ours).SelectedObjects)
            End Using

            R.RunOnList(Of BookEntryVC)(app, window, "RegistryHeader_ListView_GLAccounts", GetType(RegistryHeader), {registry}, "aBookEntryPayables")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim booked = check.GetObjectByKey(Of RegistryHeader)(registry.Oid)
                Assert.NotNull(booked.F_GLAccounts)
                Dim rows = New XPCollection(Of GLRows)(check.Session, CriteriaOperator.Parse("GLHeader.Oid=?", booked.F_GLAccounts.Oid))
                Assert.Equal(12700.0, rows.Cast(Of GLRows)().Sum(Function(r) r.AmountHUF))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BankTransferLists_ShowWhatTheEntrysTransfersLeaveAndEachBatchNameOnce()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New R.Books(TestDatabase.NewObjectSpace(app))
            Dim registry = R.TypedInvoice(app, window, books, False)
            Dim batch = "B" & books.Prefix
            Using os = TestDatabase.NewObjectSpace(app)
                For Each amount In {5000.0, 3000.0}
                    Dim transfer = os.CreateObject(Of RegistryBankTransfer)()
                    transfer.RegistryHeader = os.GetObjectByKey(Of RegistryHeader)(registry.Oid)
                    transfer.AmountHUF = amount
                    transfer.BankPrepareName = batch
                Next
                os.CommitChanges()
            End Using
            Using os = TestDatabase.NewObjectSpace(app)
                Dim rows = New XPCollection(Of RegistryBankTransferView)(os.Session, CriteriaOperator.Parse("RegistryHeader.Oid=?", registry.Oid)).ToList()
                Assert.Equal({3000.0, 5000.0}, rows.Select(Function(r) r.AmountHUF).OrderBy(Function(a) a).ToArray())
                Assert.All(rows, Sub(r) Assert.Equal(4700.0, r.DifferenceHUF))
                Assert.All(rows, Sub(r) Assert.Equal(12700.0, r.OfferedHUF))
                ' The bank document's batch-name list (GLBankPrepareName) offers the batch once.
                Dim names = os.CreateObject(Of GLBankPrepareName)().GLBankPrepareNameGroup.Select(Function(g) g.BankPrepareName).ToList()
                Assert.Equal(1, names.Where(Function(n) n = batch).Count())
            End Using
        End Using
    End Sub
End Class
