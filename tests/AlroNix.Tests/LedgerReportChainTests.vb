' Runs the ledger's balance, cash return, revaluation, row division, cost holder, reset and report
' actions end to end, inside a logged-on application's windows and popups, against the database.
' Most tests build their own company, desk and bookings through NewDesk, Booked and
' DeskWithBookings. They commit that setup before opening a view, so the controllers see it in the
' database. Popup actions go through OpenPopup, whose dialog's accept runs the action's own accept
' logic and lets its exceptions reach the test. Results are read back through a fresh object
' space, so only what was saved counts.
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module

''' <summary>
''' The ledger's balance and report jobs through the program's own controllers: cash balances and the
''' cash return (with its denomination check and closing), the revaluation of foreign-currency
''' balances, the division of a booked row, the cost holders of a person, the GL report's rows, the
''' cash flow report's rows and its drill-down, and the reset of a class's objects; the results read
''' back from the database.
''' </summary>
Public Class LedgerReportChainTests
    ''' <summary>
    ''' The dialog closer comes from TestDatabase and is the same object for every test instance, so
    ''' messages it collected earlier are still in it when a new test starts.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        ' xUnit builds a new instance of the class for each test, so this runs before every test
        ' and keeps one test's dialog messages out of the next one's.
        dialogs.Messages.Clear()
    End Sub

    Private Shared Function NewName() As String
        ' "B" followed by the first 9 hex digits of a new GUID, 10 characters in all. The short
        ' names, document numbers and account numbers built from it differ on every call, so rows
        ' left in the database by other tests don't clash with this test's rows.
        Return "B" & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    ''' <summary>A desk (cash desk or bank account) of a new company in the currency, with its account and number generators.</summary>
    Private Shared Function NewDesk(ByVal os As XPObjectSpace, ByVal type As eLiquidAssetsType, ByVal currency As String) As LiquidAssets
        ' The one name serves as the desk's short name, its description and its company's name,
        ' and it is the suffix of the desk's account and of both number generators. Tests later
        ' prefix it again to build their counter accounts.
        Dim name As String = NewName()
        Dim desk = os.CreateObject(Of LiquidAssets)()
        desk.ShortName = name
        desk.Description = name
        desk.LiquidAssetsType = type
        ' Each desk gets a company of its own, so a query by company finds only this desk's
        ' bookings. The revaluation and cash flow tests reassign the company on purpose to put two
        ' desks in one company.
        desk.CustomerFrom = os.CreateObject(Of CustomersFrom)()
        desk.CustomerFrom.FullName = name
        ' The currency is not created. It is looked up by short name in the database, and
        ' FindObject gives Nothing when no currency has that name.
        desk.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", currency))
        desk.ChartOfAccounts = Account(os, "38" & name)
        desk.NumberGeneratorIn = Generator(os, "I" & name)
        desk.NumberGeneratorOut = Generator(os, "O" & name)
        desk.NoPrint = True
        Return desk
    End Function

    ''' <summary>A booked (final, numbered) document of the desk on the day with one row: dev/huf in when positive, out when negative, against the counter account.</summary>
    Private Shared Function Booked(ByVal os As XPObjectSpace, ByVal desk As LiquidAssets, ByVal day As Date, ByVal dev As Double, ByVal huf As Double, ByVal counter As ChartOfAccounts) As GLHeader
        Dim document As GLHeader
        ' Only a bank type gets a bank document tied through LiquidAssets_Main. Every other type,
        ' including a cash desk, gets a cash document tied through LiquidAssets_Cassa.
        If desk.LiquidAssetsType = eLiquidAssetsType.NormalBank Then
            document = os.CreateObject(Of GLBank)()
            CType(document, GLBank).LiquidAssets_Main = desk
        Else
            document = os.CreateObject(Of GLCassa)()
            CType(document, GLCassa).LiquidAssets_Cassa = desk
        End If
        ' The document takes the desk's company and currency at the moment of booking. A company
        ' reassigned before this call is therefore the one the document carries.
        document.CustomersFrom = desk.CustomerFrom
        document.CurrencyName = desk.CurrencyName
        ' A fresh unique number, so documents of different tests never share one.
        document.DocumentNumber = NewName()
        document.DateExecution = day
        document.IsEditable = False
        Dim row = os.CreateObject(Of GLRows)()
        ' The sign of huf alone picks the side, and dev follows it. An in row debits the desk's
        ' account and credits the counter; the division test checks this by finding the bank
        ' account as debit. A huf of exactly 0 goes to the out branch.
        If huf > 0 Then
            row.InAmountDEV = dev
            row.InAmountHUF = huf
            row.AddGLRows(document, desk.ChartOfAccounts, counter, dev, huf, desk, Nothing, day, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, "", eGLRowsTypeVAT.eNettoRow, Guid.NewGuid())
        Else
            ' Out amounts are stored positive. For example dev -60 and huf -23000 become
            ' OutAmountDEV 60 and OutAmountHUF 23000, and the accounts are swapped so the counter
            ' is debited.
            row.OutAmountDEV = -dev
            row.OutAmountHUF = -huf
            row.AddGLRows(document, counter, desk.ChartOfAccounts, -dev, -huf, desk, Nothing, day, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, "", eGLRowsTypeVAT.eNettoRow, Guid.NewGuid())
        End If
        ' Only cash documents get their total recalculated here; bank documents are returned as
        ' built.
        If TypeOf document Is GLCassa Then CType(document, GLCassa).RecalculateTotal(CType(document, GLCassa), os, False)
        Return document
    End Function

    ''' <summary>A desk in HUF of a new company with 5000 booked in and 1200 out today against a new counter account.</summary>
    Private Shared Function DeskWithBookings(ByVal os As XPObjectSpace, ByVal type As eLiquidAssetsType, ByRef counter As ChartOfAccounts) As LiquidAssets
        ' The counter is returned through ByRef because tests assert on it or reuse it for further
        ' bookings. With 5000 in and 1200 out the desk's net is 3800.
        Dim desk = NewDesk(os, type, "HUF")
        counter = Account(os, "9" & desk.ShortName)
        Booked(os, desk, Today, 0, 5000, counter)
        Booked(os, desk, Today, 0, -1200, counter)
        Return desk
    End Function

    ''' <summary>Opens the popup of the frame's action in a popup window as the program does: its OK (the dialog's accept action) runs the action.</summary>
    Private Shared Function OpenPopup(Of T As Controller)(ByVal app As XafApplication, ByVal frame As Frame, ByVal id As String, ByVal dialog As DevExpress.ExpressApp.SystemModule.DialogController) As Window
        ' Finds the action by id among the controller's actions on the given frame. The cast fails
        ' if that action is not a popup action.
        Dim action = CType(frame.GetController(Of T)().Actions(id), DevExpress.ExpressApp.Actions.PopupWindowShowAction)
        ' The dialog controller is passed in when the window is made, so the popup has the accept
        ' action the handler below hooks into.
        Dim popup = app.CreateWindow(TemplateContext.PopupWindow, {dialog}, False)
        ' Uses the view the action itself supplies for its popup, so the test edits the same
        ' object the action will read on accept.
        popup.SetView(action.GetPopupWindowParams().View)
        ' Calling DoExecute on the accept action now runs the action's accept. A validation or
        ' other error it raises comes back to the test's call, which is how the refusal checks
        ' catch it.
        AddHandler dialog.AcceptAction.Execute, Sub(s, e) action.Accept(popup, dialog)
        Return popup
    End Function

    <Fact>
    Public Sub CashBalanceOfADeskIsItsBookedInMinusOut()
        ' Both the application and the window are disposed at the end of the Using block.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim counter As ChartOfAccounts = Nothing
            Dim cassa = DeskWithBookings(os, eLiquidAssetsType.NormalCheckout, counter)
            Dim header = os.CreateObject(Of LiquidAssetsBallanceHeader)()
            os.CommitChanges()
            ' Opening the balance view stamps it now and gets the balances.
            window.SetView(app.CreateDetailView(os, "LiquidAssetsBallanceHeader_DetailView_Cassa", True, header))
            Using check = TestDatabase.NewObjectSpace(app)
                ' Other desks in the shared database may have rows in the same balance. Single
                ' picks exactly the row of this desk and fails if there is none or more than one.
                ' The expected 3800 is 5000 in minus 1200 out.
                Dim row = check.GetObjectByKey(Of LiquidAssetsBallanceHeader)(header.Oid).LiquidAssetsBallanceRows.Cast(Of LiquidAssetsBallanceRows)().Single(Function(r) r.LiquidAssets.Oid = cassa.Oid)
                Assert.Equal(3800.0, row.BallanceHUF)
                Assert.Equal(cassa.CustomerFrom.Oid, row.CustomersFrom.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CashReturnListsThePeriodsDocumentsAndClosesOnlyWhenTheDenominationsMatch()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim cassa = NewDesk(os, eLiquidAssetsType.NormalCheckout, "HUF")
            ' Gives the desk a return report whose data type is the return rows. The close at the
            ' end is then expected to leave a document file on the closing.
            cassa.ReportData_Return = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "Return " & cassa.ShortName, .DataTypeName = GetType(LiquidAssetsReturnRows).FullName}
            Dim counter = Account(os, "9" & cassa.ShortName)
            ' Three bookings, and only the last two fall inside the seven-day period set below.
            ' The one 40 days back counts only toward the opening balance.
            Booked(os, cassa, Today.AddDays(-40), 0, 1000, counter)
            Booked(os, cassa, Today.AddDays(-1), 0, 5000, counter)
            Booked(os, cassa, Today, 0, -2000, counter)
            Dim header = os.CreateObject(Of LiquidAssetsReturnHeader)()
            header.CustomersFrom = cassa.CustomerFrom
            header.LiquidAssets = cassa
            header.DateFrom = Today.AddDays(-7)
            header.DateTo = Today
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "LiquidAssetsReturnHeader_DetailView_Cassa", True, header)
            Run(Of LiquidAssetsReturnVC)(window, view, "aGetReturn_Cassa")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim got = check.GetObjectByKey(Of LiquidAssetsReturnHeader)(header.Oid)
                ' Two rows, from the bookings of yesterday and today. The period opens with the
                ' 1000 booked before it and ends at 1000 + 5000 - 2000 = 4000.
                Assert.Equal(2, got.LiquidAssetsReturnRows.Count)
                Assert.Equal(1000.0, got.BallanceFromHUF)
                Assert.Equal(4000.0, got.BallanceToHUF)
            End Using
            ' The count typed in the denominations: 3 notes of 1 000 against a balance of 4000 is refused.
            Dim notes = header.LiquidAssetsReturnDenomination.Cast(Of LiquidAssetsReturnDenomination)().Single(Function(d) d.Denomination = "1 000")
            notes.DenominationValue = 3
            ' 3 notes of 1000 make 3000, which does not equal the 4000 balance, so the close
            ' throws. The test checks only that the message contains the expected words.
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Run(Of LiquidAssetsReturnVC)(window, view, "aGLCassaClose"))
            Assert.Contains("nem egyezik", ex.Message)
            ' 4 × 1000 = 4000 equals the balance, so the second close goes through.
            notes.DenominationValue = 4
            Run(Of LiquidAssetsReturnVC)(window, view, "aGLCassaClose")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim closed = check.GetObjectByKey(Of LiquidAssetsReturnHeader)(header.Oid)
                Assert.NotNull(closed.GLClosingTime.DocumentFile)
                Dim documents = New XPCollection(Of GLCassa)(check.Session, CriteriaOperator.Parse("LiquidAssets_Cassa.Oid=?", cassa.Oid)).ToList()
                ' Of the desk's three cash documents only the two inside the period get a closing
                ' time; the one from 40 days back stays open.
                Assert.Equal(2, documents.Where(Function(d) d.GLClosingTime IsNot Nothing).Count())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EuroCashReturnClosesWhenItsCentCoinsMakeUpTheBalance()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim cassa = NewDesk(os, eLiquidAssetsType.NormalCheckout, "EUR")
            cassa.ReportData_Return = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = "Return " & cassa.ShortName, .DataTypeName = GetType(LiquidAssetsReturnRows).FullName}
            ' 10.7 EUR booked as 4280 HUF, that is at 400. The counted coins below must make up
            ' the 10.70 in currency, not the HUF figure.
            Booked(os, cassa, Today, 10.7, 4280, Account(os, "9" & cassa.ShortName))
            Dim header = os.CreateObject(Of LiquidAssetsReturnHeader)()
            header.CustomersFrom = cassa.CustomerFrom
            header.LiquidAssets = cassa
            header.DateFrom = Today.AddDays(-7)
            header.DateTo = Today
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "LiquidAssetsReturnHeader_DetailView_Cassa", True, header)
            Run(Of LiquidAssetsReturnVC)(window, view, "aGetReturn_Cassa")
            ' 10.70 counted as a 10 note, a 50 cent and a 20 cent coin.
            For Each counted In {"10", "50 cent", "20 cent"}
                header.LiquidAssetsReturnDenomination.Cast(Of LiquidAssetsReturnDenomination)().Single(Function(d) d.Denomination = counted).DenominationValue = 1
            Next
            ' No error here means the counted 10.70 was accepted as equal to the balance; the
            ' document file read below confirms the close.
            Run(Of LiquidAssetsReturnVC)(window, view, "aGLCassaClose")
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.NotNull(check.GetObjectByKey(Of LiquidAssetsReturnHeader)(header.Oid).GLClosingTime.DocumentFile)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FifoRatesRunTwiceTakeTheOutflowFromTheIncomingRowOnce()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank, "EUR")
            Dim counter = Account(os, "9" & bank.ShortName)
            ' 100 EUR in at 40000 HUF, a rate of 400. Then 60 EUR out booked at 23000 HUF, about
            ' 383.33.
            Booked(os, bank, Today.AddDays(-2), 100, 40000, counter)
            Booked(os, bank, Today.AddDays(-1), -60, -23000, counter)
            os.CommitChanges()
            Dim rows = app.CreateListView("GLRows_ListView_Regenerate", New CollectionSource(os, GetType(GLRows)), True)
            window.SetView(rows)
            ' Selects this bank's out row, the only one of its rows with an out amount in
            ' currency.
            rows.SetSelection({os.FindObject(Of GLRows)(CriteriaOperator.Parse("LiquidAssets.Oid=? and OutAmountDEV>0", bank.Oid))})
            Run(Of LiquidAssetsBallanceVC)(window, rows, "aGenerateCurrencyRateFIFO")
            ' The second run on the same selection is the point of the test: the outflow must not
            ' be taken from the incoming row twice.
            Run(Of LiquidAssetsBallanceVC)(window, rows, "aGenerateCurrencyRateFIFO")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim booked = New XPCollection(Of GLRows)(check.Session, CriteriaOperator.Parse("LiquidAssets.Oid=?", bank.Oid)).ToList()
                ' After both runs the incoming row shows 60 of its 100 EUR used, not 120. The out
                ' row is revalued at the incoming rate: 60 × 400 = 24000.
                Assert.Equal(60.0, booked.Single(Function(r) r.InAmountDEV > 0).AmountDEVFIFO)
                Assert.Equal(24000.0, booked.Single(Function(r) r.OutAmountDEV > 0).OutAmountHUF)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RevaluationOfOneCurrencyLeavesTheCompanysDeskOfAnotherCurrencyOut()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim euro = NewDesk(os, eLiquidAssetsType.NormalBank, "EUR")
            Dim dollar = NewDesk(os, eLiquidAssetsType.NormalBank, "USD")
            ' The dollar desk is moved into the euro desk's company before any booking, so both
            ' documents below belong to one company.
            dollar.CustomerFrom = euro.CustomerFrom
            Dim counter = Account(os, "9" & euro.ShortName)
            Booked(os, euro, Today, 100, 39000, counter)
            Booked(os, dollar, Today, 100, 35000, counter)
            Dim revaluation = os.CreateObject(Of SpecTranRevaluation)()
            revaluation.ShortName = euro.ShortName
            revaluation.CustomersFrom = euro.CustomerFrom
            revaluation.CurrencyName = euro.CurrencyName
            ' Closing rate for the EUR revaluation; the USD desk's balance must not be picked up
            ' by it.
            revaluation.CurrencyRate = 400
            os.CommitChanges()
            Run(Of SpecTranRevaluationVC)(window, app.CreateDetailView(os, "SpecTranRevaluation_DetailView", True, revaluation), "aGenerateSpecTranRevaluationQuery")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim desks = check.GetObjectByKey(Of SpecTranRevaluation)(revaluation.Oid).SpecTranRevaluationLiquidAssets.Cast(Of SpecTranRevaluationLiquidAssets)()
                ' The revaluation's desks must be exactly the euro desk: one entry, no dollar
                ' desk.
                Assert.Equal({euro.Oid}, desks.Select(Function(d) d.LiquidAssets.Oid))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RevaluationValuesForeignBalancesAtTheClosingRateAndBooksAndRemovesTheDifference()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank, "EUR")
            ' The bank's booking is credited to this receivable account, and the same account is
            ' the customer's receivable account for the year (see receivables below). The
            ' revaluation's booking is later expected to debit it.
            Dim receivable = Account(os, "311" & bank.ShortName)
            ' 100 EUR at 39000 HUF, a book rate of 390.
            Booked(os, bank, Today, 100, 39000, receivable)
            ' A customer's invoice of 100 EUR booked at 390, open in full.
            Dim item = os.CreateObject(Of PCIDetail)()
            item.CustomersFrom = bank.CustomerFrom
            item.Customers = os.CreateObject(Of Customers)()
            item.Customers.FullName = bank.ShortName
            item.PartnerType = ePartnerType.eReceivables
            item.ConnectInfo = "INV-" & bank.ShortName
            item.DateExecution = Today
            ' The open item is in EUR, the currency being revalued.
            item.CurrencyName_Account = bank.CurrencyName
            ' A fresh ledger account for the item. The posted revaluation is found later through
            ' this object's key.
            item.GLAccounts = os.CreateObject(Of GLAccounts)()
            Dim receivables = os.CreateObject(Of CustomersGLParametersYear)()
            receivables.AccountYear = Today.Year
            receivables.ChartOfAccountsOut = receivable
            item.Customers.CustomersGLParameters = os.CreateObject(Of CustomersGLParameters)()
            item.Customers.CustomersGLParameters.CustomersGLParametersYear.Add(receivables)
            ' The revaluation accounts of the year, in the rate difference parameters the program reads (the first there is).
            Dim parameter = If(os.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1")), os.CreateObject(Of GLHeader_RateDiffParameter)())
            Dim year = parameter.GLHeader_RateDiffParameterYear.Cast(Of GLHeader_RateDiffParameterYear)().FirstOrDefault(Function(y) y.AccountYear = Today.Year)
            ' The year is added only when the parameter has none for the current year.
            If year Is Nothing Then
                year = os.CreateObject(Of GLHeader_RateDiffParameterYear)()
                year.GLHeader_RateDiffParameter = parameter
                year.AccountYear = Today.Year
            End If
            ' the rate difference accounts too: the rate difference jobs read the same year
            If year.ChartOfAccounts_RateDiff_Win Is Nothing Then year.ChartOfAccounts_RateDiff_Win = Account(os, "976" & bank.ShortName)
            If year.ChartOfAccounts_RateDiff_Loss Is Nothing Then year.ChartOfAccounts_RateDiff_Loss = Account(os, "876" & bank.ShortName)
            If year.ChartOfAccounts_Revaluation_Win Is Nothing Then year.ChartOfAccounts_Revaluation_Win = Account(os, "97" & bank.ShortName)
            If year.ChartOfAccounts_Revaluation_Loss Is Nothing Then year.ChartOfAccounts_Revaluation_Loss = Account(os, "87" & bank.ShortName)
            ' Open in full: the balance equals the invoiced amount in both currencies.
            item.AmountDEV_Account = 100
            item.AmountHUF_Account = 39000
            item.BallanceDEV = 100
            item.BallanceHUF = 39000
            Dim revaluation = os.CreateObject(Of SpecTranRevaluation)()
            revaluation.ShortName = bank.ShortName
            revaluation.CustomersFrom = bank.CustomerFrom
            revaluation.CurrencyName = bank.CurrencyName
            revaluation.CurrencyRate = 400
            os.CommitChanges()
            Dim form = app.CreateDetailView(os, "SpecTranRevaluation_DetailView", True, revaluation)
            Run(Of SpecTranRevaluationVC)(window, form, "aGenerateSpecTranRevaluationQuery")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim got = check.GetObjectByKey(Of SpecTranRevaluation)(revaluation.Oid)
                Dim desk = got.SpecTranRevaluationLiquidAssets.Cast(Of SpecTranRevaluationLiquidAssets)().Single()
                ' Book 39000 against 100 × 400 = 40000 at the closing rate, so the difference is
                ' 39000 - 40000 = -1000.
                Assert.Equal({100.0, 39000.0, 40000.0, -1000.0}, {desk.BallanceDEV, desk.BallanceHUF, desk.BallanceHUF_Revaluation, desk.DifferenceHUF})
                Dim open = got.SpecTranRevaluationRowsAccounts.Cast(Of SpecTranRevaluationRowsAccounts)().Single()
                ' The item's rate is derived as 39000 / 100 = 390; its revalued balance and
                ' difference match the desk's.
                Assert.Equal({390.0, 39000.0, 40000.0, -1000.0}, {open.CurrencyRate_Account, open.BallanceHUF, open.BallanceHUF_Revaluation, open.DifferenceHUF})
            End Using
            ' The difference booked from the selected account rows (Create Revaluation): the receivable up by 1000 against the revaluation gain.
            form.ObjectSpace.Refresh()
            Dim rows = CType(form.FindItem("SpecTranRevaluationRowsAccounts"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' Every generated account row is selected; there is exactly one, as the check above
            ' shows.
            rows.SetSelection(rows.CollectionSource.List.Cast(Of Object)().ToArray())
            ' Executed straight on the nested list's frame, where that list's controller instance
            ' lives.
            CType(rows.Frame.GetController(Of SpecTranRevaluationVC)().Actions("aCreateRevaluation"), DevExpress.ExpressApp.Actions.SimpleAction).DoExecute()
            Dim posted As GLAccountsRevaluations
            Using check = TestDatabase.NewObjectSpace(app)
                ' Found by the item's ledger account, which ties the posting to this test's
                ' invoice.
                posted = check.FindObject(Of GLAccountsRevaluations)(CriteriaOperator.Parse("GLAccounts.Oid=?", item.GLAccounts.Oid))
                ' The revaluation rate 400 next to the book rate 390; 100 × (400 - 390) gives the
                ' 1000 below.
                Assert.Equal({400.0, 390.0}, {posted.CurrencyRate_Revaluation, posted.CurrencyRate})
                Assert.Equal({receivable.Oid, year.ChartOfAccounts_Revaluation_Win.Oid}, {posted.GLRows.DebitChartOfAccounts.Oid, posted.GLRows.CreditChartOfAccounts.Oid})
                Assert.Equal(1000.0, posted.GLRows.AmountHUF)
            End Using
            ' Remove Revaluation takes the booked row back.
            Dim reverting = TestDatabase.NewObjectSpace(app)
            Dim list = app.CreateListView(reverting, GetType(GLAccountsRevaluations), True)
            window.SetView(list)
            list.SetSelection({reverting.GetObject(posted)})
            Run(Of SpecTranRevaluationVC)(window, list, "aRemoveRevaluation")
            Using check = TestDatabase.NewObjectSpace(app)
                ' Both the revaluation record and its booked ledger row must be gone; keys read
                ' from the earlier copy are still usable.
                Assert.Null(check.FindObject(Of GLAccountsRevaluations)(CriteriaOperator.Parse("Oid=?", posted.Oid)))
                Assert.Null(check.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", posted.GLRows.Oid)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BookedBankRowIsDividedOnlyWhenTheNewRowsAddUpToIt()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank, "HUF")
            Dim income = Account(os, "91" & bank.ShortName), other = Account(os, "96" & bank.ShortName)
            ' One booked row: 5000 in, credited to income.
            Dim document = Booked(os, bank, Today, 0, 5000, income)
            os.CommitChanges()
            ' The bank document's form, its rows list, the row selected.
            Dim rows = TestDatabase.NewObjectSpace(app)
            Dim form = app.CreateDetailView(rows, "GLBank_DetailView", True, rows.GetObjectByKey(Of GLBank)(document.Oid))
            window.SetView(form)
            Dim list = CType(form.FindItem("GLRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' The document has one row, so the first item of the list is the row being divided.
            list.SetSelection({list.CollectionSource.List(0)})
            ' Divide rows: the popup of the row, each part typed and added (Add row), then OK.
            Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
            ' Opened on the nested list's frame, because the division works on that list's
            ' selected row.
            Dim popup = OpenPopup(Of GLBankVC)(app, list.Frame, "aGLBankDivideRows", dialog)
            Dim divide = CType(popup.View.CurrentObject, GLRowsDivideH)
            ' Parts of 3000, 1000 and 1000 add up to the row's 5000.
            For Each part In {Tuple.Create(income, 3000.0), Tuple.Create(other, 1000.0), Tuple.Create(other, 1000.0)}
                ' OK with 1000 not yet divided is refused.
                If part.Item2 = 1000.0 AndAlso divide.GLRowsDivideR.Count = 2 Then Assert.Throws(Of DevExpress.Persistent.Validation.ValidationException)(Sub() dialog.AcceptAction.DoExecute())
                divide.row_CashType = eCashType.eNormal
                ' The account is brought into the popup's object space before it is assigned
                ' there.
                divide.row_ChartOfAccounts = popup.View.ObjectSpace.GetObject(part.Item1)
                divide.row_AmountHUF = part.Item2
                ' Runs the popup's aToTable_GLRowsDivide action, after which the divide object's
                ' GLRowsDivideR has one more part. The count check above relies on this.
                Run(Of GLRowsDivideVC)(popup, popup.View, "aToTable_GLRowsDivide")
            Next
            dialog.AcceptAction.DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                ' Sorted by amount, so the expected order is 1000, 1000, 3000, whatever order the
                ' rows are stored in.
                Dim divided = check.GetObjectByKey(Of GLBank)(document.Oid).GLRows.Cast(Of GLRows)().OrderBy(Function(r) r.InAmountHUF).ToList()
                Assert.Equal({1000.0, 1000.0, 3000.0}, divided.Select(Function(r) r.InAmountHUF).ToArray())
                Assert.Equal({other.Oid, other.Oid, income.Oid}, divided.Select(Function(r) r.CreditChartOfAccounts.Oid).ToArray())
                ' Every new row keeps the bank account as debit; only the credit account and the
                ' amount come from the parts.
                Assert.All(divided, Sub(r) Assert.Equal(bank.ChartOfAccounts.Oid, r.DebitChartOfAccounts.Oid))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CheckRowsOnTheBankRowsListSetsTheirCostHolderButRefusesAParentAccount()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim cassa = NewDesk(os, eLiquidAssetsType.NormalCheckout, "HUF")
            Dim income As ChartOfAccounts = Nothing
            ' The bank's counter account is returned as income, and the cash desk's 700 below is
            ' booked against it too. The desks are of different companies.
            Dim bank = DeskWithBookings(os, eLiquidAssetsType.NormalBank, income)
            Booked(os, cassa, Today, 0, 700, income)
            ' Giving income a parent makes that parent a parent account, which the check must
            ' refuse as debit.
            income.Parent = Account(os, "9P" & bank.ShortName)
            Dim holder = os.CreateObject(Of CostHolder)()
            holder.Name = bank.ShortName
            os.CommitChanges()
            ' The bank rows list of the navigation: the bank's rows, none of the cash desk's; the bank's rows selected.
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), "GLRows_ListView_Bank", True)
            window.SetView(list)
            Dim shown = list.CollectionSource.List.Cast(Of GLRows)().ToList()
            ' ?. with Equals treats a header with no company as no match instead of throwing.
            Assert.Empty(shown.Where(Function(r) Equals(r.GLHeader.CustomersFrom?.Oid, cassa.CustomerFrom.Oid)))
            ' Selects only the bank company's rows, the 5000 in and the 1200 out.
            list.SetSelection(shown.Where(Function(r) Equals(r.GLHeader.CustomersFrom?.Oid, bank.CustomerFrom.Oid)).ToArray())
            ' Check rows: a parent account as debit is refused, a cost holder is set on both rows.
            Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
            ' Opened on the window's frame, since the bank rows list is the window's own view.
            Dim popup = OpenPopup(Of BookEntryVC)(app, window, "aGLRowsCheck", dialog)
            Dim change = CType(popup.View.CurrentObject, GLRowsCheck)
            change.CostHolder = popup.View.ObjectSpace.GetObject(holder)
            change.DebitChartOfAccounts = popup.View.ObjectSpace.GetObject(income.Parent)
            ' The refusal is checked only by the start of its message.
            Assert.Contains("Csak gyermek", Assert.ThrowsAny(Of Exception)(Sub() dialog.AcceptAction.DoExecute()).Message)
            ' With no debit account chosen the accept goes through; the check then covers the cost
            ' holder only.
            change.DebitChartOfAccounts = Nothing
            dialog.AcceptAction.DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = New XPCollection(Of GLRows)(check.Session, CriteriaOperator.Parse("GLHeader.CustomersFrom.Oid=?", bank.CustomerFrom.Oid)).ToList()
                ' The bank company has exactly two one-row documents, and both rows must now carry
                ' the holder.
                Assert.Equal({holder.Oid, holder.Oid}, rows.Select(Function(r) r.CostHolder?.Oid))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ARowDividedByPercentKeepsItsAmountAcrossBothParts()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank, "HUF")
            ' A booking of 0.05 HUF, small enough that splitting it in half has to round.
            Dim document = Booked(os, bank, Today, 0, 0.05, Account(os, "9" & bank.ShortName))
            os.CommitChanges()
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), "GLRows_ListView_Bank", True)
            window.SetView(list)
            ' Selects this document's rows among everything the bank list shows; there is one.
            list.SetSelection(list.CollectionSource.List.Cast(Of GLRows)().Where(Function(r) r.GLHeader.Oid = document.Oid).ToArray())
            ' 0.05 divided at 50 %: the new row gets 0.03, the divided row keeps 0.02.
            Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
            Dim popup = OpenPopup(Of BookEntryVC)(app, window, "aGLRowsDivide", dialog)
            CType(popup.View.CurrentObject, GLRowsDivide).AmountPercent = 50
            dialog.AcceptAction.DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = check.GetObjectByKey(Of GLHeader)(document.Oid).GLRows.Cast(Of GLRows)().ToList()
                Assert.Equal(2, rows.Count)
                ' The test does not depend on how the rounding falls. Only the two parts are
                ' required, summing to 0.05 within 6 decimal places in both the amount and the in
                ' amount.
                Assert.Equal(0.05, rows.Sum(Function(r) r.AmountHUF), 6)
                Assert.Equal(0.05, rows.Sum(Function(r) r.InAmountHUF), 6)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CostHoldersOfAPersonAreSetOnlyWhenTheirPercentsMakeAHundred()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim person = os.CreateObject(Of HRPerson)()
            person.ShortName = NewName()
            Dim holders As New List(Of CostHolder)
            ' Three holders whose names start with A, B and C and end in the person's name, so
            ' sorting by name later gives A, B, C.
            For Each name In {"A", "B", "C"}
                holders.Add(os.CreateObject(Of CostHolder)())
                holders.Last().Name = name & person.ShortName
            Next
            os.CommitChanges()
            ' The person's cost holder list (nested in the person's form), its Set Cost Holder popup.
            Dim form = app.CreateDetailView(os, "HRPerson_DetailView", True, person)
            ' The popup is opened on the nested list's frame, so the action works for this person.
            Dim nested = CType(form.FindItem("HRPersonCostHolder"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' Two tries on fresh popups: 60 + 30 + 0 = 90 must be refused, and 60 + 40 + 0 = 100
            ' accepted.
            For Each percents In {New Double() {60, 30, 0}, New Double() {60, 40, 0}}
                Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
                Dim popup = OpenPopup(Of CostHolderVC)(app, nested.Frame, "aSetCostHolderToHRPerson", dialog)
                Dim lines = CType(CType(popup.View, DetailView).FindItem("SetHRPersonToCostHolderCostHolder"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
                For Each line As SetHRPersonToCostHolderCostHolder In lines.CollectionSource.Collection
                    ' Lines are matched to the test's holders by key. Lines for holders not made
                    ' here are left as they are.
                    Dim i = holders.FindIndex(Function(h) h.Oid = line.CostHolder.Oid)
                    If i >= 0 Then line.WorkPercent = percents(i)
                Next
                ' The second percent tells the rounds apart: 30 only in the first, refused try.
                If percents(1) = 30.0 Then
                    Assert.Contains("100", Assert.ThrowsAny(Of Exception)(Sub() dialog.AcceptAction.DoExecute()).Message)
                Else
                    dialog.AcceptAction.DoExecute()
                End If
            Next
            ' C's person list (nested in C's form): 20 more on C than the person's 100 is refused
            Dim holderForm = app.CreateDetailView(os, "CostHolder_DetailView", True, holders(2))
            Dim holderDialog As New DevExpress.ExpressApp.SystemModule.DialogController()
            Dim holderPopup = OpenPopup(Of CostHolderVC)(app, CType(holderForm.FindItem("HRPersonCostHolder"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.Frame, "aSetCostHolderToHRPerson", holderDialog)
            For Each line As SetHRPersonToCostHolderHRPerson In CType(CType(holderPopup.View, DetailView).FindItem("SetHRPersonToCostHolderHRPerson"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.CollectionSource.Collection
                ' With C at 20 the person would total 60 + 40 + 20 = 120, over the 100.
                If line.HRPerson.Oid = person.Oid Then line.WorkPercent = 20
            Next
            Assert.Contains("100", Assert.ThrowsAny(Of Exception)(Sub() holderDialog.AcceptAction.DoExecute()).Message)
            Using check = TestDatabase.NewObjectSpace(app)
                ' Sorted by holder name, so A's assignment comes first. Only two assignments
                ' exist: C at 0 was not kept, and the refused 20 was not saved.
                Dim assigned = New XPCollection(Of HRPersonCostHolder)(check.Session, CriteriaOperator.Parse("HRPerson.Oid=?", person.Oid)).OrderBy(Function(c) c.CostHolder.Name).ToList()
                Assert.Equal({60.0, 40.0}, assigned.Select(Function(c) c.WorkPercent).ToArray())
                ' Each accepted assignment runs to the last day of the current year.
                Assert.All(assigned, Sub(c) Assert.Equal(New Date(Today.Year, 12, 31), c.DateTo.Date))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ResetObjectDeletesEveryObjectOfTheChosenClassOnly()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            For Each name In {"A", "B"}
                ' Two objects of the class to be reset, and one object of another class that must
                ' survive.
                os.CreateObject(Of QualityOption)().ShortName = name & NewName()
            Next
            Dim kept = os.CreateObject(Of UrgentOption)()
            Dim reset = os.CreateObject(Of AlroNix.Module.Win.ResetObjects)()
            reset.ObjectType = GetType(QualityOption)
            os.CommitChanges()
            Run(Of AlroNix.Module.Win.GLResetVC)(window, app.CreateDetailView(os, "ResetObjects_DetailView", True, reset), "aResetObject")
            Using check = TestDatabase.NewObjectSpace(app)
                ' Empty over every QualityOption in the database, not only the two made here, so
                ' objects from other tests of this class are deleted as well.
                Assert.Empty(check.GetObjects(GetType(QualityOption)))
                Assert.NotNull(check.GetObjectByKey(Of UrgentOption)(kept.Oid))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GLReportListsTheCompanysBookedRowsAndChangesTheirCostHolder()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim income As ChartOfAccounts = Nothing
            ' The bank company's two rows, 5000 in and 1200 out, both against income.
            Dim bank = DeskWithBookings(os, eLiquidAssetsType.NormalBank, income)
            Dim holder = os.CreateObject(Of CostHolder)()
            holder.Name = bank.ShortName
            Dim report = os.CreateObject(Of GLReport)()
            report.ShortName = bank.ShortName
            report.ReportType = eGLReportType.GeneralLedger
            report.CustomersFrom = bank.CustomerFrom
            ' The period covers the current year up to today, so today's bookings fall inside it.
            report.FromDate = New Date(Today.Year, 1, 1)
            report.ToDate = Today
            os.CommitChanges()
            Dim form = app.CreateDetailView(os, "GLReport_DetailView", True, report)
            Run(Of GLRowsVC)(window, form, "aGenerateGLReport")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim lines = New XPCollection(Of GLReportRows)(check.Session, CriteriaOperator.Parse("GLReport.Oid=?", report.Oid)).ToList()
                ' A line for each side of each row: the bank account's lines run to its balance.
                Assert.Equal(4, lines.Count)
                Assert.Equal(3800.0, lines.Where(Function(r) r.ChartOfAccounts.Oid = bank.ChartOfAccounts.Oid).Sum(Function(r) r.BallanceAmount))
            End Using
            ' Change parameters of both rows: debit and credit alike is refused, a cost holder is set.
            form.ObjectSpace.Refresh()
            Dim rows = CType(form.FindItem("GLReportRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            rows.SetSelection(rows.CollectionSource.List.Cast(Of Object)().ToArray())
            ' First round: same debit and credit, refused. Second round: only a cost holder,
            ' accepted.
            For Each same In {True, False}
                Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
                Dim popup = OpenPopup(Of AlroNix.Module.Win.GLReportRowsVC)(app, rows.Frame, "aGLReportRows_ChangeParam", dialog)
                Dim change = CType(popup.View.CurrentObject, GLRowsCheck)
                If same Then
                    change.DebitChartOfAccounts = popup.View.ObjectSpace.GetObject(income)
                    ' Debit and credit set to the same account to provoke the refusal.
                    change.CreditChartOfAccounts = change.DebitChartOfAccounts
                    Assert.Contains("NEM lehet azonos", Assert.ThrowsAny(Of Exception)(Sub() dialog.AcceptAction.DoExecute()).Message)
                Else
                    change.CostHolder = popup.View.ObjectSpace.GetObject(holder)
                    dialog.AcceptAction.DoExecute()
                End If
            Next
            Using check = TestDatabase.NewObjectSpace(app)
                Dim lines = New XPCollection(Of GLReportRows)(check.Session, CriteriaOperator.Parse("GLReport.Oid=?", report.Oid)).ToList()
                ' Each report line and the ledger row behind it carry the holder.
                Assert.All(lines, Sub(r) Assert.Equal({holder.Oid, holder.Oid}, {r.CostHolder.Oid, r.GLRows.CostHolder.Oid}))
                ' The 5000 debit line's ledger row still credits income, so neither the refused
                ' change nor the holder-only change touched its accounts.
                Assert.Equal(income.Oid, lines.Single(Function(r) r.DebitAmount = 5000).GLRows.CreditChartOfAccounts.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GLReportPivotCellDrillsIntoItsOwnReportsRowsOnly()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' Kept outside the loop; after it, form is the second report's form.
            Dim form As DetailView = Nothing
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim income As ChartOfAccounts = Nothing
            Dim bank = DeskWithBookings(os, eLiquidAssetsType.NormalBank, income)
            ' Two reports of the same bookings: their rows hold the same values.
            For i = 1 To 2
                Dim report = os.CreateObject(Of GLReport)()
                report.ShortName = bank.ShortName & i
                report.ReportType = eGLReportType.GeneralLedger
                report.CustomersFrom = bank.CustomerFrom
                report.FromDate = New Date(Today.Year, 1, 1)
                report.ToDate = Today
                ' Committed before each generation, so each report exists in the database when its
                ' rows are made.
                os.CommitChanges()
                form = app.CreateDetailView(os, "GLReport_DetailView", True, report)
                Run(Of GLRowsVC)(window, form, "aGenerateGLReport")
            Next
            ' The second report's pivot on its form, the cell of its balance lines clicked, aViewPivotDetail.
            form.ObjectSpace.Refresh()
            ' Creates the Windows controls of the form, without which the pivot control does not
            ' exist.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(form, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim rows = CType(form.FindItem("GLReportRows_Pivot"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            Dim pivot = CType(rows.Editor, DevExpress.ExpressApp.PivotGrid.Win.PivotGridListEditor).PivotGridControl
            ' The pivot's grid is expected to be its single DataGridView child.
            Dim table = pivot.Controls.OfType(Of System.Windows.Forms.DataGridView)().Single()
            ' The index of the first row whose first cell holds "eBallance".
            Dim balance = table.Rows.Cast(Of System.Windows.Forms.DataGridViewRow)().First(Function(r) r.Cells(0).Value.Equals("eBallance")).Index
            ' The click targets the first column with an empty name, in the balance row.
            Dim cell As New System.Windows.Forms.DataGridViewCellEventArgs(table.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn)().First(Function(c) c.Name = "").Index, balance)
            ' OnCellClick is protected on DataGridView, so reflection raises the cell click as a
            ' user's click would.
            GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(table, {cell})
            Dim shown As DevExpress.ExpressApp.View = Nothing
            Dim drill = rows.Frame.GetController(Of AlroNix.Module.Win.GLReportRowsVC)().Actions("aViewPivotDetail")
            ' The drill-down's result view is taken from the action's show parameters once it has
            ' run.
            AddHandler drill.Executed, Sub(s, e) shown = e.ShowViewParameters.CreatedView
            CType(drill, DevExpress.ExpressApp.Actions.SimpleAction).DoExecute()
            ' The bank account's balance lines: those of the second report only.
            Dim got = CType(shown, DevExpress.ExpressApp.ListView).CollectionSource.List.Cast(Of GLReportRows)().ToList()
            ' The bank account's two lines, -1200 and 5000. The first report holds the same
            ' values, so the report name check below is what tells them apart.
            Assert.Equal({-1200.0, 5000.0}, got.Select(Function(r) r.BallanceAmount).OrderBy(Function(a) a))
            Assert.All(got, Sub(r) Assert.Equal(bank.ShortName & 2, r.GLReport.ShortName))
        End Using
    End Sub

    <Fact>
    Public Sub BalanceSheetSavedOnceFollowsAChangedTrialBalance()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name As String = NewName()
            Dim header = os.CreateObject(Of BallanceHeader)()
            header.ShortName = name
            header.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            header.CustomersFrom.Address1 = os.CreateObject(Of DevExpress.Persistent.BaseImpl.Address)()
            header.TrialBalanceHeader = os.CreateObject(Of TrialBalanceHeader)()
            header.TrialBalanceHeaderBefore = os.CreateObject(Of TrialBalanceHeader)()
            Dim previous = os.CreateObject(Of TrialBalance)()
            ' The previous trial balance holds the account the sheet's formula refers to.
            previous.TrialBalanceHeader = header.TrialBalanceHeaderBefore
            previous.AccountNumber = "311" & name
            previous.DebitRAmountHUF = 5000
            ' the balance's sheets: the cover and "Eszközök A" with a figure of the previous trial balance
            Using book As New ClosedXML.Excel.XLWorkbook(), bytes As New IO.MemoryStream()
                book.AddWorksheet("Borító")
                ' A cell formula naming the account from the previous trial balance.
                book.AddWorksheet("Eszközök A").Cell("C5").FormulaA1 = "GETGLBALLANCE(1,""+T311" & name & """)"
                book.SaveAs(bytes)
                ' Rewound after saving, so LoadFromStream reads the workbook from its start.
                bytes.Position = 0
                header.SpreadFileData = os.CreateObject(Of DevExpress.Persistent.BaseImpl.FileData)()
                header.SpreadFileData.LoadFromStream("BALANCE.XML", bytes)
            End Using
            os.CommitChanges()
            ' the balance opened in its form, its sheet shown
            Dim opened = Function()
                             Dim view = app.CreateDetailView(TestDatabase.NewObjectSpace(app), "BallanceHeader_DetailView", True, header)
                             window.SetView(view)
                             view.FindItem("SpreadXML").CreateControl()
                             Return CType(view.FindItem("SpreadXML").Control, Control).Controls.OfType(Of DevExpress.XtraSpreadsheet.SpreadsheetControl)().Single()
                         End Function
            ' The trial balance's 5000 is expected to show as 5 in the cell.
            Assert.Equal(5.0, opened().Document.Worksheets("Eszközök A").Cells("C5").Value.NumericValue)
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            ' the sheet the save stored, read outside the program, keeps the figure's formula and its value
            Using bytes As New IO.MemoryStream()
                CType(window.View.CurrentObject, BallanceHeader).SpreadFileData.SaveToStream(bytes)
                Dim cell = New ClosedXML.Excel.XLWorkbook(bytes).Worksheet("Eszközök A").Cell("C5")
                ' The stored sheet must still hold the formula and keep 5 as its cached value.
                Assert.Equal({"GETGLBALLANCE(1,""+T311" & name & """)", "5"}, {cell.FormulaA1, cell.CachedValue.ToString()})
            End Using
            ' Only the trial balance changes after the save; the stored sheet is left as it was.
            previous.DebitRAmountHUF = 7000
            os.CommitChanges()
            ' reopened after the save, recalculated: the figure of the changed trial balance, its sheet one of the tabs
            Dim control = opened()
            Run(Of AlroNix.Module.Win.BallanceVC)(window, window.View, "aSpreadRecalculate")
            ' After recalculation the cell follows the changed trial balance: 7000 shows as 7.
            Assert.Equal(7.0, control.Document.Worksheets("Eszközök A").Cells("C5").Value.NumericValue)
            ' The sheet must also be one of the control's tab pages.
            Assert.Contains("Eszközök A", control.Controls.OfType(Of TabControl)().Single().TabPages.Cast(Of TabPage)().Select(Function(t) t.Text))
        End Using
    End Sub

    <Fact>
    Public Sub CashflowReportHoldsThePeriodsBankAndCashRowsAndADesksOpeningBalance()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim counter As ChartOfAccounts = Nothing
            Dim bank = DeskWithBookings(os, eLiquidAssetsType.NormalBank, counter)
            Dim cassa = NewDesk(os, eLiquidAssetsType.NormalCheckout, "HUF")
            ' The cash desk is moved into the bank's company before its bookings, so the report of
            ' that company covers both desks.
            cassa.CustomerFrom = bank.CustomerFrom
            ' 700 booked on the last day of the previous year, so it falls before the current
            ' year.
            Booked(os, cassa, New Date(Today.Year, 1, 1).AddDays(-1), 0, 700, counter)
            Booked(os, cassa, Today, 0, -300, counter)
            Dim header = os.CreateObject(Of GLReportCashflowHeader)()
            header.ShortName = bank.ShortName
            header.CustomersFrom = bank.CustomerFrom
            os.CommitChanges()
            Run(Of GLReportCashflowVC)(window, app.CreateDetailView(os, "GLReportCashflowHeader_DetailView", True, header), "aGenerateCashflowReport")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = New XPCollection(Of GLReportCashflowRows)(check.Session, CriteriaOperator.Parse("GLReportCashflowHeader.Oid=?", header.Oid)).ToList()
                ' The year's rows with their counter account, and last year's 700 as the cash desk's opening on the first day.
                Dim shown = rows.Select(Function(r) String.Join(" ", r.LiquidAssets.ShortName, r.DateExecution.ToString("MMdd"), r.DateExecution_M, r.AmountHUF_Open, r.InAmountHUF, r.OutAmountHUF, r.ChartOfAccounts?.AccountNumber)).OrderBy(Function(r) r)
                Dim d = Today.ToString("MMdd ") & Today.ToString("MM ")
                ' The bank's 5000 in and 1200 out today, and the cash desk's 300 out today, each
                ' with the counter account. The cash desk's last-year 700 comes back as its
                ' opening on January 1, with no account, so that line ends in an empty field.
                Assert.Equal({bank.ShortName & " " & d & "0 0 1200 " & counter.AccountNumber, bank.ShortName & " " & d & "0 5000 0 " & counter.AccountNumber,
                              cassa.ShortName & " 0101 01 700 0 0 ", cassa.ShortName & " " & d & "0 0 300 " & counter.AccountNumber}.OrderBy(Function(r) r), shown)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CashflowHeaderHidesItsCompanyOnlyWhileEveryCompanyIsTicked()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim header = os.CreateObject(Of GLReportCashflowHeader)()
            Dim window = Show(app, app.CreateDetailView(os, "GLReportCashflowHeader_DetailView", True, header))
            Dim rules = window.GetController(Of DevExpress.ExpressApp.ConditionalAppearance.AppearanceController)()
            ' Asks the appearance controller for the CustomersFrom item's visibility in the detail
            ' view and counts it as hidden only when it is Hide.
            Dim hidden = Function() rules.GetAppearance(header, "ViewItem", "CustomersFrom", "DetailView").Visibility.GetValueOrDefault() = DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide
            Assert.False(hidden())
            header.IsCustomersFrom = True
            ' The same header, re-evaluated after the tick, must now hide the company item.
            Assert.True(hidden())
        End Using
    End Sub

    <Fact>
    Public Sub CashflowPivotCellOfTheDaysCashDocumentsDrillsIntoTheirRows()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim cassa = NewDesk(os, eLiquidAssetsType.NormalCheckout, "HUF")
            Dim counter = Account(os, "9" & cassa.ShortName)
            ' Cash documents are stamped with the time they are made: 5000 in at 9:30:00.120, 1200 out at 14:15:00.480.
            Booked(os, cassa, Today.AddHours(9.5).AddMilliseconds(120), 0, 5000, counter)
            Booked(os, cassa, Today.AddHours(14.25).AddMilliseconds(480), 0, -1200, counter)
            Dim header = os.CreateObject(Of GLReportCashflowHeader)()
            header.ShortName = cassa.ShortName
            header.CustomersFrom = cassa.CustomerFrom
            os.CommitChanges()
            Dim form = app.CreateDetailView(os, "GLReportCashflowHeader_DetailView", True, header)
            Run(Of GLReportCashflowVC)(window, form, "aGenerateCashflowReport")
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(form, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim rows = CType(form.FindItem("GLReportCashflowRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            Dim pivot = CType(rows.Editor, DevExpress.ExpressApp.PivotGrid.Win.PivotGridListEditor).PivotGridControl
            ' The year moved to the column area (its header dragged there) and the first row's cell of the year clicked.
            pivot.Fields("DateExecution_Y").Area = DevExpress.XtraPivotGrid.PivotArea.ColumnArea
            ' Refreshed after the field's area changes and before the grid is read.
            pivot.RefreshData()
            Dim table = pivot.Controls.OfType(Of System.Windows.Forms.DataGridView)().Single()
            ' Clicks the first row's cell in the first column with an empty name.
            Dim cell As New System.Windows.Forms.DataGridViewCellEventArgs(table.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn)().First(Function(c) c.Name = "").Index, 0)
            ' Raises the protected cell click through reflection, as in the GL report pivot test.
            GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(table, {cell})
            Dim shown As DevExpress.ExpressApp.View = Nothing
            Dim drill = rows.Frame.GetController(Of AlroNix.Module.Win.GLReportCashflowVC)().Actions("aViewPivotDetailCashflow")
            AddHandler drill.Executed, Sub(s, e) shown = e.ShowViewParameters.CreatedView
            CType(drill, DevExpress.ExpressApp.Actions.SimpleAction).DoExecute()
            ' On each row one of the two amounts is zero, so their sum is that row's amount. The
            ' two documents at different times of the day, 5000 and 1200, must both come up.
            Assert.Equal({1200.0, 5000.0}, CType(shown, DevExpress.ExpressApp.ListView).CollectionSource.List.Cast(Of GLReportCashflowRows)().Select(Function(r) r.InAmountHUF + r.OutAmountHUF).OrderBy(Function(a) a))
        End Using
    End Sub
End Class
