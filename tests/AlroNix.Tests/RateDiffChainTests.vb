' Drives rate-difference booking for EUR bank documents through the program's controllers. A
' helper builds a uniquely named bank with the EUR currency and its own account. It also makes
' sure this year's gain and loss accounts exist on the rate-difference parameters. One test
' generates a bank document's rate difference twice and requires the linked document to still
' exist with a single 1000 HUF row. The other test selects two payments in the Rate Diff View and
' accepts the create popup. Each payment's rate-difference row must then post only its own 1000
' HUF, one as a gain and one as a loss.
Imports DevExpress.ExpressApp.Xpo

''' <summary>
''' The rate difference of a foreign-currency bank document through the program's own controllers:
''' the bank's Generate rate diff run again replaces its rate-difference document, and the Rate Diff
''' View's Create Rate Diff on a loss and a gain.
''' </summary>
Public Class RateDiffChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    ''' <summary>A new company's bank account in EUR (named as told), with the rate difference accounts of the year in the parameters the program reads (the first there is).</summary>
    Private Shared Function EurBank(ByVal os As XPObjectSpace, ByVal name As String) As LiquidAssets
        Dim bank = os.CreateObject(Of LiquidAssets)()
        bank.ShortName = name
        bank.LiquidAssetsType = eLiquidAssetsType.NormalBank
        bank.CustomerFrom = os.CreateObject(Of CustomersFrom)()
        bank.CustomerFrom.FullName = name
        bank.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='EUR'"))
        bank.ChartOfAccounts = Account(os, "384" & name)
        ' The first parameter record in the database is reused if there is one. A year row is
        ' added only when none exists for the current year, so accounts already set for this year
        ' stay in place and the new 976/876 accounts are not used.
        Dim parameter = If(os.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1")), os.CreateObject(Of GLHeader_RateDiffParameter)())
        If Not parameter.GLHeader_RateDiffParameterYear.Cast(Of GLHeader_RateDiffParameterYear)().Any(Function(y) y.AccountYear = Today.Year) Then
            Dim year = os.CreateObject(Of GLHeader_RateDiffParameterYear)()
            year.GLHeader_RateDiffParameter = parameter
            year.AccountYear = Today.Year
            year.ChartOfAccounts_RateDiff_Win = Account(os, "976" & name)
            year.ChartOfAccounts_RateDiff_Loss = Account(os, "876" & name)
        End If
        Return bank
    End Function

    <Fact>
    Public Sub RateDiffGeneratedAgainForTheBankReplacesItsDocument()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Nine characters of a new GUID make the bank, partner and account names unique, so
            ' the test does not pick up other tests' data in the shared database.
            Dim name = "R" & Guid.NewGuid().ToString("N").Substring(0, 9)
            Dim bank = EurBank(os, name)
            Dim customer = os.CreateObject(Of Customers)()
            customer.FullName = name
            Dim document = PaidAtAnotherRate(os, bank, customer, Account(os, "311" & name))
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "GLBank_DetailView", True, document)
            Run(Of GLBankVC)(window, view, "aGenerateGLBankRateDiff")
            ' The second run is the point of this test: it must replace the first rate-difference
            ' document. The link read below therefore has to lead to a live document that still
            ' holds exactly one row.
            Run(Of GLBankVC)(window, view, "aGenerateGLBankRateDiff")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim link = check.GetObjectByKey(Of GLBank)(document.Oid).GLHeader_RateDiff
                ' The document is looked up by a criteria query rather than through the link
                ' object, so the test requires it to be found as a stored document.
                Dim live = check.FindObject(Of GLMixed)(CriteriaOperator.Parse("Oid=?", link.Oid))
                Assert.NotNull(live)
                Assert.Equal(1000.0, live.GLRows.Cast(Of GLRows)().Single().AmountHUF)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RateDiffView_ALossAndAGainCreatedTogetherEachPostOnlyTheirOwnPartnerAmount()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name = "R" & Guid.NewGuid().ToString("N").Substring(0, 9)
            Dim bank = EurBank(os, name)
            Dim customer = os.CreateObject(Of Customers)()
            customer.FullName = name
            ' The customer's GL parameters for this year provide the receivable account (311 plus
            ' the name). The invoices debit it and the payments credit it.
            customer.CustomersGLParameters = os.CreateObject(Of CustomersGLParameters)()
            Dim year = os.CreateObject(Of CustomersGLParametersYear)()
            year.CustomersGLParameters = customer.CustomersGLParameters
            year.AccountYear = Today.Year
            year.ChartOfAccountsOut = Account(os, "311" & name)
            Dim income = Account(os, "91" & name)
            ' Two invoices of 100 EUR booked at 390 and at 410 on a GL account document, both paid at 400 by the bank.
            Dim booked = os.CreateObject(Of GLAccounts)()
            booked.CustomersFrom = bank.CustomerFrom
            booked.CurrencyName = bank.CurrencyName
            booked.DateExecution = Today
            Dim paid = os.CreateObject(Of GLBank)()
            paid.CustomersFrom = bank.CustomerFrom
            paid.LiquidAssets_Main = bank
            paid.CurrencyName = bank.CurrencyName
            paid.CurrencyRate = 400
            paid.DateExecution = Today
            paid.IsEditable = False
            Dim payments As New Dictionary(Of Double, GLRows)
            ' Worked numbers: 100 EUR booked at 390 gives 39000 HUF, and at 410 gives 41000 HUF.
            ' Both payments are 100 EUR at 400, which is 40000 HUF. Each invoice row and its
            ' payment share the reference name & rate, which pairs them up.
            For Each rate As Double In {390.0, 410.0}
                os.CreateObject(Of GLRows)().AddGLRows(booked, year.ChartOfAccountsOut, income, 100, 100 * rate, Nothing, customer, Today, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, name & rate, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid(), eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.eReceivables)
                payments(rate) = os.CreateObject(Of GLRows)()
                payments(rate).InAmountDEV = 100
                payments(rate).InAmountHUF = 40000
                payments(rate).AddGLRows(paid, bank.ChartOfAccounts, year.ChartOfAccountsOut, 100, 40000, bank, customer, Today, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, name & rate, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid(), eTransactionType.ePartnerCredit, eCashType.ePartner, ePartnerType.eReceivables)
            Next
            os.CommitChanges()
            ' Both payments selected in the Rate Diff View, Create Rate Diff's popup accepted.
            Dim list = app.CreateListView("RateDiffView_ListView", app.CreateCollectionSource(TestDatabase.NewObjectSpace(app), GetType(RateDiffView), "RateDiffView_ListView"), True)
            window.SetView(list)
            ' Only this test's customer's rows are selected, and exactly two are expected: one per
            ' payment.
            list.SetSelection(list.CollectionSource.List.Cast(Of RateDiffView)().Where(Function(r) r.Customers.Oid = customer.Oid).Cast(Of Object)().ToArray())
            Assert.Equal(2, list.SelectedObjects.Count)
            AcceptPopup(Of RateDiffVC)(app, window, "aCreateRateDiffView")
            Using check = TestDatabase.NewObjectSpace(app)
                ' The gain (booked at 390) in, the loss (booked at 410) out.
                Dim posted = Function(rate As Double) check.GetObjectByKey(Of GLRows)(payments(rate).Oid).GLRowsRateDiff
                ' 40000 − 39000 = 1000 is received above the booked value, so it goes on the in
                ' side. 41000 − 40000 = 1000 is received below the booked value, so it goes on the
                ' out side. Each payment's row carries only its own difference, never the pair's
                ' sum or their net zero.
                Assert.Equal({1000.0, 0.0}, {posted(390).InAmountHUF, posted(390).OutAmountHUF})
                Assert.Equal({0.0, 1000.0}, {posted(410).InAmountHUF, posted(410).OutAmountHUF})
            End Using
        End Using
    End Sub
End Class
