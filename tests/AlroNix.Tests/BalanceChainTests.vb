' Drives partner balances, aging, the partner-to-ledger checker, aged payables queries, VAT
' reports, Intrastat and the closed-year form end to end, through the program's own view
' controllers against the shared test database. Each test logs on, opens a window and builds its
' data, either through fresh R.Books sets or as objects committed from new object spaces. It then
' runs a controller action on a detail or list view and reads the result back through a separate
' object space, so only stored data is checked. Most balance tests share one path: BookedInvoice
' types, dates, books and rebuilds an invoice, then Aging generates the aging table and filters it
' by supplier.
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.Module
Imports R = AlroNix.Tests.RegistryChainTests

''' <summary>
''' Partner balances past the booking of an incoming invoice: the partner items rebuilt (PCI check) and
''' the group aging table generated, its buckets chosen by the invoice's due date; through the program's
''' own controllers.
''' </summary>
Public Class BalanceChainTests
    ''' <summary>
    ''' The closer is shared by every test through TestDatabase, so messages it collected would
    ''' otherwise carry over from earlier tests.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        ' xUnit builds a new instance per test, so clearing here gives each test an empty message
        ' list; the Intrastat test relies on this when it asserts that no message appeared.
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>Types an invoice due in the given days, books it from its task (Goto Next Step With GLAccount) and rebuilds its partner items.</summary>
    Private Shared Function BookedInvoice(ByVal app As XafApplication, ByVal window As Window, ByVal books As R.Books, ByVal dueInDays As Integer) As RegistryHeader
        ' R.TypedInvoice comes from the registry chain tests and returns the stored header, whose
        ' Oid is the key for every later lookup here.
        Dim registry = R.TypedInvoice(app, window, books, False)
        Using os = TestDatabase.NewObjectSpace(app)
            ' The due date is set and committed in its own object space before any view opens, so
            ' the detail view below and the later aging both read the stored date. With dueInDays
            ' = -5 the invoice is already five days overdue.
            os.GetObjectByKey(Of RegistryHeader)(registry.Oid).F_DatePayment = Today.AddDays(dueInDays)
            os.CommitChanges()
        End Using
        ' The detail view gets a fresh object space, so it loads the header as committed above
        ' rather than the object typed earlier.
        window.SetView(app.CreateDetailView(TestDatabase.NewObjectSpace(app), "RegistryHeader_DetailView", True, registry))
        Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistryGotoNextStep"))
        Dim tasks = TestDatabase.NewObjectSpace(app)
        Dim id = "RegistryTasks_ListView_Not_Completed_Full"
        Dim list = app.CreateListView(id, app.CreateCollectionSource(tasks, GetType(RegistryTasks), id), True)
        window.SetView(list)
        ' The task list holds the open tasks of all registries, so the row is picked by its
        ' header's Oid and selected before the group action runs on the selection.
        list.SetSelection({tasks.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader.Oid=?", registry.Oid))})
        ' The popup's handler fills the controlling field with the first controlling of the books.
        ' The object is pulled into the popup's own object space through GetObject, because XPO
        ' will not assign an object from another session.
        Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistryTaskGroupGotoNextStepWithGLAccount", Sub(v) CType(v.CurrentObject, RegistryTaskGoToNewtStepWithGLAccount).Controlling = v.ObjectSpace.GetObject(books.Controlling(0))))
        ' The PCI check runs on the registry list with just this header selected. This is the step
        ' that rebuilds the partner items that the aging table and the checker later read.
        R.RunOnList(Of RegistryVC)(app, window, "RegistryHeader_ListView", GetType(RegistryHeader), {registry}, "aPCICheck_RegistryHeader")
        Return registry
    End Function

    ''' <summary>Generates the group aging table from its list view and returns the supplier's rows.</summary>
    Private Shared Function Aging(ByVal app As XafApplication, ByVal window As Window, ByVal books As R.Books) As List(Of PCIGroupAging)
        ' The generate action runs on the list view with nothing selected. The table is then read
        ' through a new object space, so only committed rows are returned.
        R.RunOnList(Of PCIGroupAgingVC)(app, window, "PCIGroupAging_ListView", GetType(PCIGroupAging), {}, "aGeneratePCIGroupAging")
        Dim os = TestDatabase.NewObjectSpace(app)
        ' The rows are filtered by the supplier of the given books, and callers take Single(), so
        ' each supplier is expected to end up with exactly one aged row.
        Return New XPCollection(Of PCIGroupAging)(os.Session, CriteriaOperator.Parse("Customers.Oid=?", books.Supplier.Oid)).ToList()
    End Function

    <Fact>
    Public Sub BookedInvoiceIsAgedInTheBucketOfItsDueDate()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New R.Books(TestDatabase.NewObjectSpace(app))
            Dim registry = BookedInvoice(app, window, books, 40)
            ' A due date 40 days ahead falls in the 90-day bucket, so that column alone carries
            ' the balance and the other buckets sum to zero.
            Dim row = Aging(app, window, books).Single()
            Assert.Equal(registry.Oid, row.PCIGroup.RegistryHeader.Oid)
            ' Math.Abs leaves the sign of the payable balance out of the check, while the equality
            ' on the next lines keeps the sign between the balance and its bucket.
            Assert.Equal(12700.0, Math.Abs(row.BallanceHUF))
            Assert.False(row.IsExpired)
            Assert.Equal(row.BallanceHUF, row.F03_90HUF)
            Assert.Equal(0.0, row.F02_30HUF + row.F04_1YEARHUF + row.F01_EXPIREDHUF)
        End Using
    End Sub

    <Fact>
    Public Sub PastDueInvoiceIsAgedExpiredAndALaterOneInTheYearBucket()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' Two separate Books sets give each invoice its own supplier, so each Aging call below
            ' returns only its own invoice's row.
            Dim late = New R.Books(TestDatabase.NewObjectSpace(app)), later = New R.Books(TestDatabase.NewObjectSpace(app))
            ' A due date five days past falls in the expired bucket. The invoice due in 100 days
            ' lies past 90 days and falls in the one-year bucket.
            BookedInvoice(app, window, late, -5)
            BookedInvoice(app, window, later, 100)
            Dim expired = Aging(app, window, late).Single()
            Assert.True(expired.IsExpired)
            Assert.Equal(expired.BallanceHUF, expired.F01_EXPIREDHUF)
            Dim year = Aging(app, window, later).Single()
            Assert.Equal(year.BallanceHUF, year.F04_1YEARHUF)
            Assert.Equal(0.0, year.F01_EXPIREDHUF + year.F03_90HUF)
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceDueTodayIsAgedExpired()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New R.Books(TestDatabase.NewObjectSpace(app))
            ' A due date of today is already counted as expired, so the whole amount lands in the
            ' expired column and not in the 30-day one.
            BookedInvoice(app, window, books, 0)
            Dim row = Aging(app, window, books).Single()
            Assert.Equal(12700.0, Math.Abs(row.F01_EXPIREDHUF))
        End Using
    End Sub

    <Fact>
    Public Sub PartnerItemsOfABookedInvoiceAgreeWithItsSupplierAccount()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New R.Books(TestDatabase.NewObjectSpace(app))
            BookedInvoice(app, window, books, 8)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' the checker reads the payables account of every partner parameter year: years other tests left without one go
            os.Delete(New XPCollection(Of CustomersGLParametersYear)(os.Session, CriteriaOperator.Parse("IsNull(ChartOfAccountsIn)")))
            ' an open item of the same supplier with another company stays out of this company's balance
            Dim item = os.FindObject(Of PCIDetail)(CriteriaOperator.Parse("Customers.Oid=?", books.Supplier.Oid))
            ' This item shares the supplier, partner type, connection and date of the booked one
            ' but belongs to a newly created company. Its 500 must not show in the checker row,
            ' which is why the PCI balance below still equals 12700 and not 13200.
            Dim other = os.CreateObject(Of PCIDetail)()
            other.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            other.Customers = item.Customers
            other.PartnerType = item.PartnerType
            other.ConnectInfo = item.ConnectInfo
            other.DateExecution = item.DateExecution
            other.BallanceHUF = 500
            ' The checker is restricted to the books' prefix, their company and payables, closed
            ' as of today, so it compares only this test's supplier account with its partner
            ' items.
            Dim checker = os.CreateObject(Of PCIGLChecker)()
            checker.ShortName = books.Prefix
            checker.CustomersFrom = os.GetObject(books.Type.CustomersFrom)
            checker.PartnerType = ePartnerType.ePayabels
            checker.DateClose = Today
            os.CommitChanges()
            ' Run opens the checker's detail view in the window and fires the generate action. The
            ' result rows are then read through a fresh object space.
            Run(Of PCICheckerVC)(window, app.CreateDetailView(os, "PCIGLChecker_DetailView", True, checker), "aGeneratePCIChecker")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim row = New XPCollection(Of PCIGLCheckerRows)(check.Session, CriteriaOperator.Parse("PCIGLChecker.Oid=? and Customers.Oid=?", checker.Oid, books.Supplier.Oid)).Single()
                ' The ledger side is asserted with its sign, while the partner-item side is
                ' compared by absolute value only.
                Assert.Equal(12700.0, row.BallanceHUF_GL)
                Assert.Equal(12700.0, Math.Abs(row.BallanceHUF_PCI))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AgedPayablesQueryPutsAnInvoiceTwentyDaysLateInTheSixteenToThirtyDaysColumn()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New R.Books(TestDatabase.NewObjectSpace(app))
            ' A due date 20 days ago gives a delay of 20 days, which falls in the 16-to-30-day
            ' column of the aged payables query.
            BookedInvoice(app, window, books, -20)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim query = os.CreateObject(Of ABRQueryHeader)()
            query.ShortName = books.Prefix
            query.PartnerType = ePartnerType.ePayabels
            ' Delays are counted from the execution date, up to the close date of today.
            query.ABRQueryDateType = eABRQueryDateType.eFromDateExecution
            query.DateClose = Today
            os.CommitChanges()
            Run(Of ABRQueryVC)(window, app.CreateDetailView(os, "ABRQueryHeader_DetailView", True, query), "aGenerateABRQuery")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim detail = New XPCollection(Of ABRQueryRowsDetail)(check.Session, CriteriaOperator.Parse("ABRQueryHeader.Oid=? and Customers.Oid=?", query.Oid, books.Supplier.Oid)).Single()
                ' DelayedDay is compared as a Long, so the expected value is written 20L for
                ' Assert.Equal to match types.
                Assert.Equal(20L, detail.DelayedDay)
                Assert.Equal(12700.0, Math.Abs(detail.D03_016_030HUF))
                Dim row = New XPCollection(Of ABRQueryRows)(check.Session, CriteriaOperator.Parse("ABRQueryHeader.Oid=? and Customers.Oid=?", query.Oid, books.Supplier.Oid)).Single()
                ' The summary row for the supplier must carry the same 16-to-30-day amount as its
                ' single detail row.
                Assert.Equal(detail.D03_016_030HUF, row.D03_016_030HUF)
            End Using
            ' the print on the queries list with no query selected does nothing
            Run(Of ABRQueryVC)(window, app.CreateListView(os, "ABRQueryHeader_ListView", True), "aPrintABRReport")
        End Using
    End Sub

    <Fact>
    Public Sub CustomersFromPickedOnANewUnsavedQueryAreStoredWithTheQuery()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim query = os.CreateObject(Of ABRQueryHeader)()
            ' The detail view is opened before the company below exists, so its preselected
            ' company list cannot contain it.
            window.SetView(app.CreateDetailView(os, "ABRQueryHeader_DetailView", True, query))
            ' a company made after the query was opened is not among its preselected ones
            Dim other = TestDatabase.NewObjectSpace(app)
            Dim group = other.CreateObject(Of CustomersFrom)()
            ' A random eight-character suffix keeps the company name unique across runs. The
            ' query's short name reuses it.
            group.FullName = "Q" & Guid.NewGuid().ToString("N").Substring(0, 8)
            other.CommitChanges()
            query.ShortName = group.FullName
            ' The companies of the query are shown in a nested list property editor, and the
            ' select action lives on that editor's frame, not on the window.
            Dim groups = CType(CType(window.View, DetailView).FindItem("ABRQueryCustomersFrom"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            Assert.DoesNotContain(groups.ListView.CollectionSource.List.Cast(Of ABRQueryCustomersFrom)(), Function(r) r.CustomersFrom.Oid = group.Oid)
            ' The popup selects only the new company, brought into the popup's object space.
            ' Accepting it must store the link even though the query itself was never saved
            ' before.
            Assert.True(AcceptPopup(Of ABRQueryVC)(app, groups.Frame, "aSelectCustomersFromABR", Sub(v) CType(v, DevExpress.ExpressApp.ListView).SetSelection({v.ObjectSpace.GetObject(group)})))
            Using check = TestDatabase.NewObjectSpace(app)
                ' A new object space sees only committed data, so finding the link here shows that
                ' the query and its picked company were both stored.
                Dim picked = check.FindObject(Of ABRQueryCustomersFrom)(CriteriaOperator.Parse("CustomersFrom.Oid=?", group.Oid))
                Assert.Equal(query.Oid, picked.ABRQueryHeader.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub VATReportOfABookedInvoiceIsPrintedWithTheVATReportForm()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New R.Books(TestDatabase.NewObjectSpace(app))
            Dim registry = R.TypedInvoice(app, window, books)
            ' The invoice is moved to its booking step, marked ready, and then booked as payables
            ' from the ledger registry list.
            R.ToBookingStep(app, window, registry)
            R.MarkReady(app, registry)
            R.RunOnList(Of BookEntryVC)(app, window, "RegistryHeader_ListView_GLAccounts", GetType(RegistryHeader), {registry}, "aBookEntryPayables")
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The report form is looked up by name and created only when missing, so reruns
            ' against the same database do not add duplicates. It is committed together with the
            ' report below.
            If os.FindObject(Of ReportData)(CriteriaOperator.Parse("Name=?", "ÁFA Riport")) Is Nothing Then
                Dim form = os.CreateObject(Of ReportData)()
                form.Name = "ÁFA Riport"
                form.DataTypeName = GetType(VATReportDetail).FullName
            End If
            Dim report = os.CreateObject(Of VATReport)()
            report.ShortName = books.Prefix
            report.CustomersFrom = os.GetObject(books.Type.CustomersFrom)
            ' The report covers the current calendar month. For a 31-day month, DateFrom is the
            ' 1st, and adding a month then subtracting a day gives the 31st.
            report.DateFrom = New Date(Today.Year, Today.Month, 1)
            report.DateTo = report.DateFrom.AddMonths(1).AddDays(-1)
            report.DateVAT = report.DateTo
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "VATReport_DetailView", True, report)
            Run(Of VATReportVC)(window, view, "aGenerateVATReport")
            ' The total is read through a new object space, so it reflects what the generate
            ' action stored.
            Assert.Equal(2700.0, TestDatabase.NewObjectSpace(app).GetObjectByKey(Of VATReport)(report.Oid).TotalAmountIn)
            Dim printed As New IO.MemoryStream()
            ' The handler catches the preview, exports the report to PDF in memory, and marks the
            ' event handled so no preview window is shown.
            AddHandler window.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().CustomShowPreview,
                Sub(s, e)
                    CType(e.Report, DevExpress.XtraReports.UI.XtraReport).ExportToPdf(printed)
                    e.Handled = True
                End Sub
            Run(Of VATReportVC)(window, view, "aVATReportPrint")
            ' Code page 28591 maps each byte to one character, so text written uncompressed in the
            ' PDF can be searched as a string.
            Dim pdf As String = Text.Encoding.GetEncoding(28591).GetString(printed.ToArray())
            Assert.Contains("1350", pdf)
            Assert.Contains("Document Number: " & books.Type.ShortName & " ", pdf)
        End Using
    End Sub

    <Fact>
    Public Sub VATReportListsTheVATOfGeneralLedgerDocumentsWithoutAPartnerOverTheLimitTogether()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New R.Books(TestDatabase.NewObjectSpace(app))
            Dim os = TestDatabase.NewObjectSpace(app)
            ' two general ledger documents of the month, each booking 600000 input VAT (no partner): under the limit one by one, over it together
            For Each number In {"A", "B"}
                Dim document = os.CreateObject(Of GLMixed)()
                document.CustomersFrom = os.GetObject(books.Type.CustomersFrom)
                document.DocumentNumber = number & books.Prefix
                document.DateExecution = Today
                ' The documents are stored as non-editable, like finished documents, and they have
                ' no partner.
                document.IsEditable = False
                Dim row = os.CreateObject(Of GLRows)()
                row.GLHeader = document
                row.VAT = os.GetObject(books.VAT)
                row.DebitChartOfAccounts = os.GetObject(books.VAT.ChartOfAccountsIn)
                ' The debit goes to the VAT's input account and the credit to the first
                ' controlling's account.
                row.CreditChartOfAccounts = os.GetObject(books.Controlling(0).ChartOfAccounts)
                row.AmountHUF = 600000
            Next
            Dim report = os.CreateObject(Of VATReport)()
            report.ShortName = books.Prefix
            report.CustomersFrom = os.GetObject(books.Type.CustomersFrom)
            report.DateFrom = New Date(Today.Year, Today.Month, 1)
            report.DateTo = report.DateFrom.AddMonths(1).AddDays(-1)
            report.DateVAT = report.DateTo
            os.CommitChanges()
            Run(Of VATReportVC)(window, app.CreateDetailView(os, "VATReport_DetailView", True, report), "aGenerateVATReport")
            Dim listed = New XPCollection(Of VATReportGroupCustomers2M)(TestDatabase.NewObjectSpace(app).Session, CriteriaOperator.Parse("VATReport.Oid=?", report.Oid))
            ' The whole list is compared as an array of type-and-amount pairs, so any extra
            ' grouping row, or a per-document row, fails the test.
            Assert.Equal({Tuple.Create(eVAT2MType.eCummulative, 1200000.0)}, listed.Select(Function(g) Tuple.Create(g.VAT2MType, g.AmountVATIn)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub IntrastatSumsTheMonthsDeliveryNoteRowsFromEUSendersByTariff()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' A six-character random mark prefixes every name and tariff number made here, so the
            ' final "like" filter sees only this run's rows.
            Dim mark = Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim countries As New Dictionary(Of String, CountryExtend)
            Dim tariffs As New Dictionary(Of String, CustomsTariffs)
            Dim type = os.CreateObject(Of DeliveryNoteInType)()
            type.NumberGenerator = os.CreateObject(Of NumberGenerator)()
            type.NumberGenerator.ShortName = "I" & mark
            type.NumberGenerator.SerialNumberDigit = 4
            ' Each tuple is a country code, quantity, discount price and weight. Two rows come
            ' from German senders and one from a US sender.
            For Each typed In {Tuple.Create("DE", 2.0, 0.0, 5.0), Tuple.Create("DE", 3.0, 100.0, 7.0), Tuple.Create("US", 1.0, 0.0, 1.0)}
                ' Countries and tariffs are made once per code, so both German rows share one
                ' tariff and are summed into one Intrastat row.
                If Not countries.ContainsKey(typed.Item1) Then
                    countries(typed.Item1) = os.CreateObject(Of CountryExtend)()
                    countries(typed.Item1).ShortName = typed.Item1
                    tariffs(typed.Item1) = os.CreateObject(Of CustomsTariffs)()
                    tariffs(typed.Item1).CustomsTariffNumber = mark & typed.Item1
                End If
                Dim supplier = os.CreateObject(Of Customers)()
                supplier.FullName = mark & typed.Item1
                supplier.Address1 = os.CreateObject(Of Address)()
                supplier.Address1.Country = countries(typed.Item1)
                Dim product = os.CreateObject(Of Products)()
                product.ShortName = mark & typed.Item1
                product.CustomsTariff = tariffs(typed.Item1)
                Dim note = os.CreateObject(Of DeliveryNoteInHeader)()
                note.Customers = supplier
                note.DeliveryNoteInType = type
                note.DateExecution = Today
                Dim row = os.CreateObject(Of DeliveryNoteInRows)()
                row.DeliveryNoteInHeader = note
                row.Products = product
                row.QTT = typed.Item2
                ' The row amount is the quantity times the list price less the discount, so the
                ' second German row is worth 3 × 900.
                row.ListPriceHUF = 1000
                row.DiscountPriceHUF = typed.Item3
                row.Weight = typed.Item4
            Next
            Dim header = os.CreateObject(Of IntrastatHeader)()
            header.DateExecution = Today
            header.IntrastatParameters = os.CreateObject(Of IntrastatParameters)()
            ' The parameters share their number generator with the delivery note type created
            ' above.
            header.IntrastatParameters.NumberGenerator = type.NumberGenerator
            os.CommitChanges()
            Run(Of IntrastatHeader_VC)(window, app.CreateDetailView(os, "IntrastatHeader_DetailView", True, header), "aIntrastatHeader_GenerateIntrastatRows")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = New XPCollection(Of IntrastatRows)(check.Session, CriteriaOperator.Parse("IntrastatHeader.Oid=? and CustomsTariffs.CustomsTariffNumber like ?", header.Oid, mark & "%")).ToList()
                Assert.Empty(dialogs.Messages)
                Assert.Equal(mark & "DE", rows.Single().CustomsTariffs.CustomsTariffNumber)
                ' The German rows give 2 × 1000 + 3 × (1000 − 100) = 2000 + 2700 = 4700, and their
                ' weights give 5 + 7 = 12. The US row adds nothing.
                Assert.Equal(2 * 1000.0 + 3 * 900.0, rows.Single().AmountHUF)
                Assert.Equal(12.0, rows.Single().Weight)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ClosedYearsFormShowsItsTrialBalanceBeforeCloseReadOnlyAndItsDividendDocument()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim bank As LiquidAssets = Nothing
            ' ClosedYear closes a year and hands back the bank it used through the ByRef argument.
            ' The bank's short name then picks out that year's header.
            LedgerChainTests.ClosedYear(app, window, bank)
            Dim list = StorageChainTests.Navigated(app, "GLOpenCloseHeader_ListView")
            Dim year = list.CollectionSource.List.Cast(Of GLOpenCloseHeader)().Single(Function(h) h.ShortName = bank.ShortName)
            ' The detail view is shown through TestDatabase.Show inside a Using block, so the
            ' window is disposed when the checks end.
            Using shown = TestDatabase.Show(app, app.CreateDetailView(list.ObjectSpace, year))
                Dim before = CType(CType(shown.View, DetailView).FindItem("TrialBalanceHeaderBeforeClose"), DevExpress.ExpressApp.Editors.DetailPropertyEditor)
                Dim snapshot = CType(before.DetailView.CurrentObject, TrialBalanceHeader)
                Assert.Equal(year.TrialBalanceHeaderBeforeClose.Oid, snapshot.Oid)
                ' Before the close, the bank account's row of the trial balance snapshot must hold
                ' a debit of 5000.
                Assert.Equal(5000.0, snapshot.TrialBalance.Cast(Of TrialBalance)().Single(Function(r) r.AccountNumber = bank.ChartOfAccounts.AccountNumber).DebitAmountHUF)
                ' An inactive modifications controller on the nested frame means the trial balance
                ' snapshot is shown read-only.
                Assert.False(before.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().Active)
                ' the dividend document the header made at its first save, shown without New (GLMixedVC)
                Dim dividend = CType(CType(shown.View, DetailView).FindItem("GLMixed_AfterDividend"), DevExpress.ExpressApp.Editors.DetailPropertyEditor)
                Assert.Equal(year.GLMixed_AfterDividend.Oid, CType(dividend.DetailView.CurrentObject, GLMixed).Oid)
                ' The nested dividend document must be the one linked to the header, and its
                ' frame's New controller must be inactive.
                Assert.False(dividend.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active)
            End Using
        End Using
    End Sub
End Class
