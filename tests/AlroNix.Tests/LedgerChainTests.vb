' Drives the ledger's documents end to end through their view controllers against a database: each
' test builds its master data in one object space, commits it, runs controller actions on list or
' detail views in a window, and reads the outcome back in a fresh object space, so only stored
' state is checked. NewDesk builds a HUF desk with its own company, account and number generator.
' RunOnSaved opens a saved document from its list, and AddRow types a row and adds it.
' CompensationWithRows, YearToClose and ClosedYear chain these helpers into ready states. The
' order matters: a document is committed before it is selected in another space's list, row fields
' are set before the To table action, and finalizing or storno comes after the rows. Names and
' account numbers carry a fresh suffix from NewName, so the desks, partners and accounts each test
' creates don't share numbers with other tests.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module

''' <summary>
''' The ledger's bank, compensation and mixed documents through the program's own controllers: a
''' document opened for rows from its list (Make Editable), rows typed into its row fields and added
''' (To table), the document finalized or reversed, the result read back from the database.
''' </summary>
Public Class LedgerChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Private Shared Function NewName() As String
        ' Ten characters: "L" plus the first nine hex digits of a new GUID, since format "N" has
        ' no dashes. For example, a GUID starting 3f2a9c01b7 gives "L3f2a9c01b".
        Return "L" & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    ''' <summary>Saves the new document, selects it in its list and runs the action there (Make Editable, Storno); returns the view the action opens.</summary>
    Private Shared Function RunOnSaved(Of T As Controller)(ByVal app As XafApplication, ByVal window As Window, ByVal saving As XPObjectSpace, ByVal document As Object, ByVal id As String) As View
        ' Commits first: the document must be stored before os.GetObject below can load it into
        ' the list's object space.
        saving.CommitChanges()
        ' The list gets its own object space, so the view the action opens starts from the stored
        ' document rather than from the caller's instances.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim list = app.CreateListView(os, document.GetType(), True)
        list.Editor.CreateControls() ' the grid the list shows (the bank list's controller hooks it)
        window.SetView(list)
        ' The selection must hold the list space's instance of the document, which is why it goes
        ' through GetObject.
        list.SetSelection({os.GetObject(document)})
        Dim opened As View = Nothing
        Dim action = window.GetController(Of T)().Actions(id)
        ' Captures the view from the Executed arguments' ShowViewParameters. If the action opens
        ' no view, opened stays Nothing and so does the result, as with the storno call, whose
        ' result is ignored.
        Dim handler As EventHandler(Of ActionBaseEventArgs) = Sub(s, e) opened = e.ShowViewParameters.CreatedView
        AddHandler action.Executed, handler
        Run(Of T)(window, list, id)
        ' Detached again, so a later run of the same action in this window no longer writes to
        ' this finished call's local.
        RemoveHandler action.Executed, handler
        Return opened
    End Function

    ''' <summary>A bank account or compensation desk in HUF of a new company, with its account and incoming number generator.</summary>
    Private Shared Function NewDesk(ByVal os As XPObjectSpace, ByVal type As eLiquidAssetsType) As LiquidAssets
        ' One name serves as short name, description, company name and the suffix of the account
        ' and generator names.
        Dim name As String = NewName()
        Dim desk = os.CreateObject(Of LiquidAssets)()
        desk.ShortName = name
        desk.Description = name
        desk.LiquidAssetsType = type
        ' Each desk gets a new company of its own, so its documents, cards and closing headers
        ' hang on a company no other test uses.
        desk.CustomerFrom = os.CreateObject(Of CustomersFrom)()
        desk.CustomerFrom.FullName = name
        ' Looks up the stored HUF currency instead of creating it; FindObject gives Nothing if
        ' there is none.
        desk.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        ' The desk's account is "384" followed by the name, for example "384L3f2a9c01b". The popup
        ' test compares account numbers built the same way.
        desk.ChartOfAccounts = Account(os, "384" & name)
        desk.NumberGeneratorIn = os.CreateObject(Of NumberGenerator)()
        desk.NumberGeneratorIn.ShortName = "I" & name
        ' Four serial digits, the width of the "0001" prefix the compensation test expects on its
        ' finalized number.
        desk.NumberGeneratorIn.SerialNumberDigit = 4
        Return desk
    End Function

    ''' <summary>Types a normal row (account, amount, credit or debit) into the document's row fields and adds it.</summary>
    Private Shared Sub AddRow(Of T As Controller)(ByVal window As Window, ByVal view As DetailView, ByVal type As eTransactionType, ByVal account As ChartOfAccounts, ByVal amount As Double)
        ' CurrentObject is typed Object, so the row_ assignments below bind late, at run time. Any
        ' document passed in through its view must have these row_ members, or the call throws.
        Dim document = view.CurrentObject
        document.row_TransactionType = type
        ' The partner type is set to not set on every call, so the added row carries no partner
        ' type.
        document.row_PartnerType = ePartnerType.eNotSet
        ' The account comes from another object space, so it is first loaded into the view's
        ' space; objects of two XPO sessions can't be mixed in one reference.
        document.row_ChartOfAccounts = view.ObjectSpace.GetObject(account)
        document.row_AmountHUF = amount
        ' The action id comes from the controller's type name without "VC": GLBankVC gives
        ' "aToTable_GLBank" and GLCompensationVC gives "aToTable_GLCompensation". A controller
        ' named otherwise would need its own id.
        Run(Of T)(window, view, "aToTable_" & GetType(T).Name.Replace("VC", ""))
    End Sub

    ''' <summary>A compensation of a new desk with a credit row of 700 and a debit row of the given amount, ready to finalize.</summary>
    Private Shared Function CompensationWithRows(ByVal app As XafApplication, ByVal window As Window, ByVal debit As Double) As DetailView
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim desk = NewDesk(os, eLiquidAssetsType.Compensatory)
        ' The counter account is "46" plus the desk's short name, so it is new for each
        ' compensation.
        Dim counter = Account(os, "46" & desk.ShortName)
        Dim document = os.CreateObject(Of GLCompensation)()
        document.CustomersFrom = desk.CustomerFrom
        document.LiquidAssets_Main = desk
        document.DateExecution = Today
        ' CType throws if Make Editable opens no view or opens something other than a DetailView,
        ' so the helper fails before typing the first row.
        Dim view = CType(RunOnSaved(Of GLCompensationVC)(app, window, os, document, "aMakeEditable_GLCompensation"), DetailView)
        AddRow(Of GLCompensationVC)(window, view, eTransactionType.eNormalCredit, counter, 700)
        ' Both rows go to the same counter account. A debit of 700 balances the 700 credit, while
        ' the unbalanced test passes 500 and leaves 700 against 500.
        AddRow(Of GLCompensationVC)(window, view, eTransactionType.eNormalDebit, counter, debit)
        Return view
    End Function

    <Fact>
    Public Sub LedgerChain_BankDocumentWithTwoRowsIsFinalizedOnItsAccountAndItsCardIsQueried()
        ' Each test uses its own logged-on application and a view-context window, both disposed
        ' when the Using ends.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank)
            Dim income = Account(os, "91" & bank.ShortName)
            ' The income and cost accounts carry the bank's name, so the rows' accounts can be
            ' checked by Oid without meeting accounts of other tests.
            Dim cost = Account(os, "52" & bank.ShortName)
            Dim document = os.CreateObject(Of GLBank)()
            document.CustomersFrom = bank.CustomerFrom
            document.LiquidAssets_Main = bank
            ' Numbered by hand here, while the compensation gets its number when finalized.
            document.DocumentNumber = "K-" & bank.ShortName
            document.DateExecution = Today
            Dim view = CType(RunOnSaved(Of GLBankVC)(app, window, os, document, "aMakeEditable_GLBank"), DetailView)
            AddRow(Of GLBankVC)(window, view, eTransactionType.eNormalCredit, income, 5000)
            AddRow(Of GLBankVC)(window, view, eTransactionType.eNormalDebit, cost, 1200)
            ' Finalizing runs in the editing view after both rows are added. The checks then read
            ' a new object space, so only what was committed counts.
            Run(Of GLBankVC)(window, view, "aFinal_GLBank")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim done = check.GetObjectByKey(Of GLBank)(document.Oid)
                Assert.False(done.IsEditable)
                ' The totals follow the row types: the 5000 credit row counts as in, and the 1200
                ' debit row counts as out.
                Assert.Equal(5000.0, done.TotalInAmountHUF)
                Assert.Equal(1200.0, done.TotalOutAmountHUF)
                ' Sorted by amount, so the 1200 row comes first and the 5000 row second, whatever
                ' order the collection returns.
                Dim rows = done.GLRows.Cast(Of GLRows)().OrderBy(Function(r) r.AmountHUF).ToList()
                Assert.All(rows, Sub(r) Assert.Equal(bank.Oid, r.LiquidAssets.Oid))
                ' Each pair is {debit, credit}. The 1200 debit row debits cost and credits the
                ' bank's account; the 5000 credit row debits the bank's account and credits
                ' income.
                Assert.Equal({cost.Oid, bank.ChartOfAccounts.Oid}, {rows(0).DebitChartOfAccounts.Oid, rows(0).CreditChartOfAccounts.Oid})
                Assert.Equal({bank.ChartOfAccounts.Oid, income.Oid}, {rows(1).DebitChartOfAccounts.Oid, rows(1).CreditChartOfAccounts.Oid})
            End Using
            ' The bank account's card for the year: its opening, the 5000 in and the 1200 out, running to 3800.
            Dim card = os.CreateObject(Of GLCardsHeader)()
            card.CustomersFrom = bank.CustomerFrom
            card.ChartOfAccount = bank.ChartOfAccounts
            ' The card runs from 1 January of this year to today, so the document dated today
            ' falls inside it.
            card.DateFrom = New Date(Today.Year, 1, 1)
            card.DateTo = Today
            ' Committed before the query, so the card has a stored key for the query and for the
            ' later read-back.
            os.CommitChanges()
            ' The query runs on a detail view of the card built on the same object space. Its rows
            ' are read afterwards from a new space.
            Run(Of GLCardVC)(window, app.CreateDetailView(os, "GLCardsHeader_DetailView", True, card), "aGLCardsQuery")
            Using check = TestDatabase.NewObjectSpace(app)
                ' Ordered by RowIndex: the opening line first, then the 5000 and the 1200 lines,
                ' as the three-element arrays below expect.
                Dim lines = check.GetObjectByKey(Of GLCardsHeader)(card.Oid).GLCardsRows.Cast(Of GLCardsRows)().OrderBy(Function(r) r.RowIndex).ToList()
                Assert.Equal({0.0, 5000.0, 0.0}, lines.Select(Function(r) r.DebitAmountHUF).ToArray())
                Assert.Equal({0.0, 0.0, 1200.0}, lines.Select(Function(r) r.CreditAmountHUF).ToArray())
                ' The running balance is 0 + 5000 − 1200 = 3800 on the last line.
                Assert.Equal(3800.0, lines.Last().BallanceRulliringHUF)
            End Using
            ' The opening line has no ledger row: its document and partner check do nothing.
            Dim cardRows = app.CreateListView(os, GetType(GLCardsRows), True)
            window.SetView(cardRows)
            ' Picks the row of this card whose RowIndex is 1; the card's Oid fills the ?
            ' parameter.
            cardRows.SetSelection({os.FindObject(Of GLCardsRows)(CriteriaOperator.Parse("GLCardsHeader.Oid=? and RowIndex=1", card.Oid))})
            For Each id In {"aGLCardsOpenDocument", "aPCICheckDetail_GLCard"}
                ' Both actions run on that single row, and the test passes only if neither throws.
                Run(Of GLCardVC)(window, cardRows, id)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub LedgerChain_EuroBankRowPaidInForintKeepsTheForintAmountAsItsSecondAmount()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank)
            ' Switched to EUR after NewDesk and before any commit, so the desk is stored as a euro
            ' bank.
            bank.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='EUR'"))
            Dim income = Account(os, "91" & bank.ShortName)
            Dim document = os.CreateObject(Of GLBank)()
            document.CustomersFrom = bank.CustomerFrom
            document.DateExecution = Today
            ' the rate typed before the account is chosen
            document.row_CurrencyRate = 400
            document.LiquidAssets_Main = bank
            Dim view = CType(RunOnSaved(Of GLBankVC)(app, window, os, document, "aMakeEditable_GLBank"), DetailView)
            ' The editing view holds its own instance of the document, and the row fields are set
            ' on it rather than on document.
            Dim editing = CType(view.CurrentObject, GLBank)
            editing.row_TransactionType = eTransactionType.eNormalCredit
            editing.row_PartnerType = ePartnerType.eNotSet
            editing.row_ChartOfAccounts = view.ObjectSpace.GetObject(income)
            ' The second currency is HUF, so the row's second amount is its forint value.
            editing.row_CurrencyName2 = view.ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            ' the rate first, then the euro amount: 100 EUR at 400
            editing.row_CurrencyRate = 400
            ' With 400 set, 100 EUR gives 100 × 400 = 40000 forint, the value both assertions
            ' expect.
            editing.row_AmountDEV = 100
            Run(Of GLBankVC)(window, view, "aToTable_GLBank")
            Using check = TestDatabase.NewObjectSpace(app)
                ' Single fails unless exactly one row was added to the document.
                Dim row = check.GetObjectByKey(Of GLBank)(document.Oid).GLRows.Cast(Of GLRows)().Single()
                Assert.Equal(40000.0, row.InAmountHUF)
                Assert.Equal(40000.0, row.InAmountDEV2)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LedgerChain_SupplierClosedForTheYearIsOpenedOnItsAccountOfTheNextYear()
        Dim name As String = NewName()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim supplier = os.CreateObject(Of Customers)()
            supplier.FullName = name
            supplier.CustomersGLParameters = os.CreateObject(Of CustomersGLParameters)()
            Dim payable As New List(Of ChartOfAccounts)
            ' Two account years, each with its own payable account "454" plus the name. The list
            ' keeps them in year order: 2031 at index 0 and 2032 at index 1.
            For Each accountYear In {2031, 2032}
                Dim setting = os.CreateObject(Of CustomersGLParametersYear)()
                setting.CustomersGLParameters = supplier.CustomersGLParameters
                setting.AccountYear = accountYear
                setting.ChartOfAccountsIn = Account(os, "454" & name)
                setting.ChartOfAccountsIn.AccountYear = accountYear
                payable.Add(setting.ChartOfAccountsIn)
                ' Each year also gets a plain account with no suffix, "492" for 2031 and "491" for
                ' 2032; only its year is set here.
                Account(os, If(accountYear = 2031, "492", "491")).AccountYear = accountYear
            Next
            ' a supplier's invoice of 1000 in 2031
            Dim invoice = os.CreateObject(Of GLAccounts)()
            invoice.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            invoice.Customers = supplier
            invoice.PartnerType = ePartnerType.ePayabels
            invoice.ConnectInfo = name
            invoice.DateExecution = New Date(2031, 6, 1)
            ' Stored as not editable and dated inside 2031, the year being closed.
            invoice.IsEditable = False
            Dim row = os.CreateObject(Of GLRows)()
            row.GLHeader = invoice
            row.Customer = supplier
            row.PartnerType = ePartnerType.ePayabels
            ' The row repeats the invoice's supplier, partner type and ConnectInfo; the opening
            ' row is later found by the supplier's Oid.
            row.ConnectInfo = name
            row.DebitChartOfAccounts = Account(os, "52" & name)
            ' Credited to the 2031 payable account; the check expects the 1000 on the 2032
            ' account.
            row.CreditChartOfAccounts = payable(0)
            row.AmountHUF = 1000
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(GLAccounts), True)
            window.SetView(list)
            ' Selects the invoice from os itself, since the list was created on os.
            list.SetSelection({invoice})
            ' The popup's YearClose is set to 2031 before it is accepted. The resulting row is
            ' then looked up by the supplier and the eOpen row type.
            AcceptPopup(Of GLAccountsVC)(app, window, "aGenerateOpenClosePCIRecord", Sub(v) CType(v.CurrentObject, GLAccountsOpenClosePCIPopup).YearClose = 2031)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim opening = check.FindObject(Of GLRows)(CriteriaOperator.Parse("Customer.Oid=? and GLRowsType=?", supplier.Oid, eGLRowsType.eOpen))
                Assert.Equal(1000.0, opening.AmountHUF)
                ' payable(1) is the 2032 account, so the opening lands on the next year's account.
                Assert.Equal(payable(1).Oid, opening.CreditChartOfAccounts.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LedgerChain_BalancedCompensationIsFinalizedAndNumbered()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' A debit of 700 matches the credit of 700.
            Dim view = CompensationWithRows(app, window, 700)
            Run(Of GLCompensationVC)(window, view, "aFinal_GLCompensation")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim done = check.GetObjectByKey(Of GLCompensation)(CType(view.CurrentObject, GLCompensation).Oid)
                Assert.False(done.IsEditable)
                ' StartsWith, since only the four-digit serial prefix is fixed.
                Assert.StartsWith("0001", done.DocumentNumber)
                ' Exactly the two added rows are on the document after finalizing.
                Assert.Equal(2, done.GLRows.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub UnbalancedCompensationIsNotFinalized()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' A debit of 500 against the credit of 700 leaves the document 200 out of balance.
            Dim view = CompensationWithRows(app, window, 500)
            ' The refusal surfaces as a ValidationException from the finalize run, and its message
            ' must name CloseHUF.
            Dim ex = Assert.Throws(Of DevExpress.Persistent.Validation.ValidationException)(Sub() Run(Of GLCompensationVC)(window, view, "aFinal_GLCompensation"))
            Assert.Contains("CloseHUF", ex.Message)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim kept = check.GetObjectByKey(Of GLCompensation)(CType(view.CurrentObject, GLCompensation).Oid)
                ' Read back from the database, the refused document is still editable.
                Assert.True(kept.IsEditable)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MixedDocumentStornoBooksItsRowsReversed()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Only a company is needed. It later finds both the document and its reversal.
            Dim company = os.CreateObject(Of CustomersFrom)()
            company.FullName = NewName()
            Dim document = os.CreateObject(Of GLMixed)()
            document.CustomersFrom = company
            document.DateExecution = Today
            Dim view = CType(RunOnSaved(Of GLMixedVC)(app, window, os, document, "aMakeEditable_GLMixed"), DetailView)
            Dim mixed = CType(view.CurrentObject, GLMixed)
            ' The accounts are created in the editing view's object space, so they can be assigned
            ' to its document without GetObject.
            Dim debit = Account(CType(view.ObjectSpace, XPObjectSpace), "T" & company.FullName)
            Dim credit = Account(CType(view.ObjectSpace, XPObjectSpace), "K" & company.FullName)
            ' Two rows, 300 and 45, each added with the same debit and credit accounts.
            For Each amount In {300.0, 45.0}
                mixed.row_TransactionType = eTransactionType.eNormalDebit
                mixed.row_DebitChartOfAccounts = debit
                mixed.row_CreditChartOfAccounts = credit
                mixed.row_AmountHUF = amount
                Run(Of GLMixedVC)(window, view, "aToTable_GLMixed")
            Next
            Run(Of GLMixedVC)(window, view, "aFinal_GLMixed")
            ' Storno runs from the list on the stored document. The view it opens is not used.
            RunOnSaved(Of GLMixedVC)(app, window, os, document, "aStorno_GLMixed")
            Using check = TestDatabase.NewObjectSpace(app)
                ' The original and its reversal both carry the company, so this query returns just
                ' those two.
                Dim both = New XPCollection(Of GLMixed)(check.Session, CriteriaOperator.Parse("CustomersFrom.Oid=?", company.Oid)).ToList()
                Assert.Equal(2, both.Count)
                ' Both are flagged as storno: the original as well as the reversal.
                Assert.All(both, Sub(d) Assert.True(d.IsStorno))
                ' The reversal is the document whose Oid differs from the original's.
                Dim reversal = both.Single(Function(d) d.Oid <> document.Oid)
                ' Its rows carry the negated amounts, sorted ascending: −300 before −45.
                Assert.Equal({-300.0, -45.0}, reversal.GLRows.Cast(Of GLRows)().Select(Function(r) r.AmountHUF).OrderBy(Function(a) a).ToArray())
            End Using
        End Using
    End Sub

    ''' <summary>A fixed-width line of the bank's statement file: each field's text at its column.</summary>
    Private Shared Function StatementLine(ByVal length As Integer, ParamArray fields As Object()) As String
        ' Starts as length spaces, so every column no field covers stays blank.
        Dim line As New Text.StringBuilder(New String(" "c, length))
        ' The fields come in pairs, column then text, so the loop steps by two. An odd count fails
        ' on the missing text.
        For i As Integer = 0 To fields.Length - 1 Step 2
            ' Remove then Insert at the same column replaces as many characters as the text has,
            ' which keeps the length: StatementLine(8, 2, "ab") gives "  ab    ". A field that
            ' runs past the end makes Remove throw ArgumentOutOfRangeException.
            line.Remove(CInt(fields(i)), CStr(fields(i + 1)).Length).Insert(CInt(fields(i)), CStr(fields(i + 1)))
        Next
        Return line.ToString()
    End Function

    <Fact>
    Public Sub LedgerChain_BankStatementFileIsImportedIntoABankDocumentWhosePartnerRowsGetThePartnersAccountsOfTheYear()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank)
            ' Eight hex characters for the bank's account number. The file writes it without
            ' dashes, while the stored number has them.
            Dim account As String = Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim info = os.CreateObject(Of BankInformation)()
            info.LiquidAssests = bank
            ' The statement's header field is account & "0123456700000000", the same digits as
            ' this number without its dashes.
            info.AccountNumber = account & "-01234567-00000000"
            ' The partner's bank account and its receivable (out) and payable (in) accounts of the statement's year.
            Dim partner = os.CreateObject(Of Customers)()
            partner.FullName = NewName()
            ' Next's upper bound is exclusive, so this is always an eight-digit number from
            ' 10000000 to 99999999.
            Dim partnerAccount As String = New Random().Next(10000000, 100000000).ToString()
            Dim bankAccount = os.CreateObject(Of CustomerBankAccounts)()
            bankAccount.Customers = partner
            ' The file holds partnerAccount & "12345678", sixteen digits. The check expects the
            ' line's account number back in this full stored form with dashes.
            bankAccount.AccountNumber = partnerAccount & "-12345678-00000000"
            partner.CustomersGLParameters = os.CreateObject(Of CustomersGLParameters)()
            Dim year = os.CreateObject(Of CustomersGLParametersYear)()
            year.CustomersGLParameters = partner.CustomersGLParameters
            ' 2026 matches the year of the statement's dates, so the partner rows get this year's
            ' accounts.
            year.AccountYear = 2026
            year.ChartOfAccountsOut = TestDatabase.Account(os, "311" & partner.FullName)
            year.ChartOfAccountsIn = TestDatabase.Account(os, "454" & partner.FullName)
            ' The statement (11) opening 1121209.50 on 2026.12.10 and closing 1125009.50 on 2026.12.11,
            ' a credit of 5000 from the partner's account, a debit of 2000 to it and a debit of 1200 (12).
            Dim file = String.Join(vbCrLf, {
                StatementLine(140, 0, "11K-" & account.Substring(0, 4), 10, account & "0123456700000000", 34, "HUF", 85, "20261210", 93, "20261211", 101, "0000000000112120950", 120, "0000000000112500950"),
                StatementLine(920, 0, "12", 182, "Vevo Kft", 322, partnerAccount & "12345678", 356, "Invoice 2026/17", 851, "0000000000500000"),
                StatementLine(920, 0, "12", 636, "Vevo Kft", 776, partnerAccount & "12345678", 356, "Refund 2026/17", 902, "0000000000200000"),
                StatementLine(920, 0, "12", 356, "Account fee", 902, "0000000000120000")})
            Dim header = os.CreateObject(Of BankImportHeader)()
            ' The header's short name uses all eight characters. The bank document's number comes
            ' from the file, "K-" plus the first four, as checked below.
            header.ShortName = "K-" & account
            header.FileData = New DevExpress.Persistent.BaseImpl.FileData(os.Session)
            ' The file text is loaded as ASCII bytes under the name statement.txt.
            header.FileData.LoadFromStream("statement.txt", New IO.MemoryStream(Text.Encoding.ASCII.GetBytes(file)))
            ' Committed so the header and its file are stored before the import reads them.
            os.CommitChanges()
            ' The import runs on the header's detail view in the window, and its results are read
            ' in a fresh object space.
            Run(Of AlroNix.Module.Win.BankImportVC)(window, app.CreateDetailView(os, "BankImportHeader_DetailView", True, header), "aBankImport")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim statement = check.GetObjectByKey(Of BankImportHeader)(header.Oid).BankImportHeaderSum.Cast(Of BankImportHeaderSum)().Single()
                Assert.Equal({New Date(2026, 12, 10), New Date(2026, 12, 11)}, {statement.DateOpen, statement.DateClose})
                ' The last two digits of an amount field are the decimals: "0000000000112120950"
                ' is 1121209.50 and "0000000000500000" is 5000. The close is 1121209.50 + 5000 −
                ' 2000 − 1200 = 1125009.50.
                Assert.Equal({1121209.5, 1125009.5}, {statement.AmountOpen, statement.AmountClose})
                Assert.Equal(bank.Oid, statement.LiquidAssets.Oid)
                ' Trim strips the padding of the fixed-width note field before the sorted notes
                ' are compared.
                Assert.Equal({"Account fee", "Invoice 2026/17", "Refund 2026/17"}, statement.BankImportHeaderSumDetail.Cast(Of BankImportHeaderSumDetail)().Select(Function(d) d.NoteRow.Trim()).OrderBy(Function(n) n).ToArray())
                ' Credit and debit are added, so each line yields its amount whichever side holds
                ' it: 1200, 2000 and 5000 once sorted.
                Assert.Equal({1200.0, 2000.0, 5000.0}, statement.BankImportHeaderSumDetail.Cast(Of BankImportHeaderSumDetail)().Select(Function(d) d.CreditAmount + d.DebitAmount).OrderBy(Function(a) a).ToArray())
                ' The 5000 credit line is the partner's receipt, and its account number must equal
                ' the stored partner account.
                Assert.Equal(bankAccount.AccountNumber, statement.BankImportHeaderSumDetail.Cast(Of BankImportHeaderSumDetail)().Single(Function(d) d.CreditAmount = 5000).AccountNumber)
                Assert.Equal("K-" & account.Substring(0, 4), statement.GLBank.DocumentNumber)
                Assert.Equal(bank.Oid, statement.GLBank.LiquidAssets_Main.Oid)
                Assert.Equal(New Date(2026, 12, 10), statement.GLBank.DateExecution)
            End Using
            ' Create GLRows on the statement: the partner's receipt credits its receivable, its refund debits its payable.
            Using sums = TestDatabase.NewObjectSpace(app)
                Dim statement = sums.GetObjectByKey(Of BankImportHeader)(header.Oid).BankImportHeaderSum.Cast(Of BankImportHeaderSum)().Single()
                Run(Of AlroNix.Module.Win.BankImportVC)(window, app.CreateDetailView(sums, "BankImportHeaderSum_DetailView", True, statement), "aCreateGLRows")
                Using check = TestDatabase.NewObjectSpace(app)
                    ' Only the rows of the statement's bank document whose customer is the
                    ' partner.
                    Dim rows = New XPCollection(Of GLRows)(check.Session, CriteriaOperator.Parse("GLHeader.Oid=? and Customer.Oid=?", statement.GLBank.Oid, partner.Oid)).ToList()
                    ' The 5000 receipt debits the bank's account and credits the partner's
                    ' receivable account of 2026.
                    Assert.Equal({bank.ChartOfAccounts.Oid, year.ChartOfAccountsOut.Oid}, rows.Where(Function(r) r.InAmountHUF = 5000).Select(Function(r) {r.DebitChartOfAccounts.Oid, r.CreditChartOfAccounts.Oid}).Single())
                    ' The 2000 refund debits the partner's payable account of 2026 and credits the
                    ' bank's account.
                    Assert.Equal({year.ChartOfAccountsIn.Oid, bank.ChartOfAccounts.Oid}, rows.Where(Function(r) r.OutAmountHUF = 2000).Select(Function(r) {r.DebitChartOfAccounts.Oid, r.CreditChartOfAccounts.Oid}).Single())
                End Using
            End Using
        End Using
    End Sub
    ''' <summary>Rows booked through Create GLBank Rows on a statement's line: a receipt and a supplier payment of the partner picked in the popup.</summary>
    <Fact>
    Public Sub BankRowsOfThePopupJoinTheStatementsBankDocumentWithThePartnersAccountsOfTheYear()
        ' No window here: the popup runs on the frame of the statement view's line list.
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank)
            Dim partner = os.CreateObject(Of Customers)()
            partner.FullName = NewName()
            partner.CustomersGLParameters = os.CreateObject(Of CustomersGLParameters)()
            Dim year = os.CreateObject(Of CustomersGLParametersYear)()
            year.CustomersGLParameters = partner.CustomersGLParameters
            year.AccountYear = Today.Year
            year.ChartOfAccountsOut = Account(os, "311" & partner.FullName)
            year.ChartOfAccountsIn = Account(os, "454" & partner.FullName)
            ' a statement's line of 2000 and the statement's bank document
            Dim statement = New BankImportHeaderSum(os.Session) With {.CurrencyName = bank.CurrencyName}
            Dim document = New GLBank(os.Session) With {.BankImportHeaderSum = statement, .LiquidAssets_Main = bank, .DateExecution = Today}
            Dim line = New BankImportHeaderSumDetail(os.Session) With {.BankImportHeaderSum = statement, .DebitAmount = 2000}
            os.CommitChanges()
            ' The lines are reached through the list property editor of the statement's detail
            ' view. Its nested ListView carries the selection, and its Frame carries the
            ' controller.
            Dim lines = CType(app.CreateDetailView(os, "BankImportHeaderSum_DetailView", True, statement).FindItem("BankImportHeaderSumDetail"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            lines.ListView.SetSelection({line}.ToList())
            ' Two popups on the same selected line, ICSE_C then ICSE. Each sets the transaction
            ' type, the partner and the bank's account, all loaded into the popup's object space.
            For Each type In {eTransactionType.ICSE_C, eTransactionType.ICSE}
                TestDatabase.AcceptPopup(Of AlroNix.Module.Win.BankImportVC)(app, lines.Frame, "aCreateGLBankRows",
                    Sub(v)
                        CType(v.CurrentObject, BankImportPopup).TransactionType = type
                        CType(v.CurrentObject, BankImportPopup).Customers = v.ObjectSpace.GetObject(partner)
                        CType(v.CurrentObject, BankImportPopup).ChartOfAccounts = v.ObjectSpace.GetObject(bank.ChartOfAccounts)
                    End Sub)
            Next
            ' the receipt credits the partner's receivable, the payment debits its payable, each against the bank's account
            Using check = TestDatabase.NewObjectSpace(app)
                ' The rows are read through the statement and filtered to the partner.
                Dim rows = check.GetObjectByKey(Of BankImportHeaderSum)(statement.Oid).GLRows.Where(Function(r) r.Customer.Oid = partner.Oid)
                ' The debit>credit account numbers are compared sorted as text. For bank suffix L1
                ' and partner L2 they are "384L1>311L2" and "454L2>384L1".
                Assert.Equal({"384" & bank.ShortName & ">311" & partner.FullName, "454" & partner.FullName & ">384" & bank.ShortName}, rows.Select(Function(r) r.DebitChartOfAccounts.AccountNumber & ">" & r.CreditChartOfAccounts.AccountNumber).OrderBy(Function(p) p))
            End Using
        End Using
    End Sub

    ''' <summary>A new bank's year of 5000 booked in on its account, stored, and the year's new close header, not yet saved.</summary>
    Private Shared Function YearToClose(ByVal os As XPObjectSpace, ByRef bank As LiquidAssets) As GLOpenCloseHeader
        ' bank is ByRef, so the caller gets the new desk for its checks.
        bank = NewDesk(os, eLiquidAssetsType.NormalBank)
        ' The current year's 492 account is created only if none is stored, so later runs reuse
        ' it. The closed-year test expects it as the close's debit account.
        If os.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='492' and AccountYear=?", Today.Year)) Is Nothing Then Account(os, "492")
        ' The year's booking: 5000 in on the bank account.
        Dim booked = os.CreateObject(Of GLMixed)()
        booked.CustomersFrom = bank.CustomerFrom
        booked.DateExecution = Today
        ' The booking is stored as not editable, like a finished document.
        booked.IsEditable = False
        ' One 5000 row between the bank's account and an income account with the bank's suffix,
        ' dated today with a new Guid. It is built by AddGLRows on a new GLRows of os, with booked
        ' as its document.
        os.CreateObject(Of GLRows)().AddGLRows(booked, bank.ChartOfAccounts, Account(os, "91" & bank.ShortName), 0, 5000, Nothing, Nothing, Today, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, "", eGLRowsTypeVAT.eNettoRow, Guid.NewGuid())
        ' Committed so the booking is stored before the close header is made.
        os.CommitChanges()
        Dim year = os.CreateObject(Of GLOpenCloseHeader)()
        year.ShortName = bank.ShortName
        year.CustomersFrom = bank.CustomerFrom
        year.AccountYearClose = Today.Year
        ' Closes the current year and opens the next: a run in 2025 closes 2025 and opens 2026.
        year.AccountYearOpen = Today.Year + 1
        ' The header is returned unsaved; the caller commits it or saves it through its view.
        Return year
    End Function

    ''' <summary>A new bank's year of 5000 booked in on its account, closed to the balance account from its close header's form (the trial balances before close and after the dividend generated first); the form.</summary>
    Friend Shared Function ClosedYear(ByVal app As XafApplication, ByVal window As Window, ByRef bank As LiquidAssets) As DetailView
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim year = YearToClose(os, bank)
        ' Commits the header so the actions below work on a stored header.
        os.CommitChanges()
        Dim view = app.CreateDetailView(os, "GLOpenCloseHeader_DetailView", True, year)
        ' The order follows the summary: open/close rows first, then the dividend trial balance,
        ' then the close.
        Run(Of GLOpenCloseVC)(window, view, "aGenerateOpenCloseRows")
        Run(Of GLOpenCloseVC)(window, view, "aGenerateTrialBalanceDividend")
        Run(Of GLOpenCloseVC)(window, view, "aCloseAccountYearBallance")
        Return view
    End Function

    <Fact>
    Public Sub BeforeClosePaneOfANewYearCloseShowsTheRowsGenerateOpenCloseRowsMade()
        ' A real 1000 by 800 form hosts the view's control, so its editors and nested panes are
        ' created as on screen.
        Using app = LoggedOnApplication(), form As New Windows.Forms.Form With {.Width = 1000, .Height = 800}
            Dim bank As LiquidAssets = Nothing
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim view = app.CreateDetailView(os, "GLOpenCloseHeader_DetailView", True, YearToClose(os, bank))
            ' The view gets a window from TestDatabase.Show, and that window's controllers run the
            ' save and the action.
            Dim window = TestDatabase.Show(app, view)
            form.Controls.Add(CType(DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)), Windows.Forms.Control))
            form.Show()
            ' the header's first save makes the trial balance the pane shows, the action fills it
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            Run(Of GLOpenCloseVC)(window, view, "aGenerateOpenCloseRows")
            ' The before-close pane is a nested detail view; its TrialBalance list is read through
            ' the collection source.
            Dim before = CType(view.FindItem("TrialBalanceHeaderBeforeClose"), DevExpress.ExpressApp.Editors.DetailPropertyEditor)
            Dim rows = CType(before.DetailView.FindItem("TrialBalance"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.CollectionSource.List
            ' The bank account's line shows the year's 5000 on the debit side.
            Assert.Equal(5000.0, rows.Cast(Of TrialBalance)().Single(Function(r) r.AccountNumber = bank.ChartOfAccounts.AccountNumber).DebitAmountHUF)
        End Using
    End Sub

    <Fact>
    Public Sub YearIsClosedToTheBalanceAccountAndReopened()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim bank As LiquidAssets = Nothing
            Dim view = ClosedYear(app, window, bank)
            Dim year = CType(view.CurrentObject, GLOpenCloseHeader)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim closed = check.GetObjectByKey(Of GLOpenCloseHeader)(year.Oid)
                Assert.True(closed.IsClosedBallance)
                ' The close's GLMixed must hold exactly one row crediting the bank's account.
                Dim row = closed.GLMixed_AfterClose_Ballance.GLRows.Cast(Of GLRows)().Single(Function(r) r.CreditChartOfAccounts.Oid = bank.ChartOfAccounts.Oid)
                ' CObj lets the account number text and the amount share one Object array: the row
                ' debits "492" with 5000.
                Assert.Equal({"492", 5000.0}, {CObj(row.DebitChartOfAccounts.AccountNumber), CObj(row.AmountHUF)})
            End Using
            ' Reopen runs on the same view after the close has been checked.
            Run(Of GLOpenCloseVC)(window, view, "aReopenAccountYear")
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.False(check.GetObjectByKey(Of GLOpenCloseHeader)(year.Oid).IsClosedBallance)
                ' After reopening, no GLMixed tied to the header is left.
                Assert.Empty(New XPCollection(Of GLMixed)(check.Session, CriteriaOperator.Parse("GLOpenCloseHeader.Oid=?", year.Oid)))
            End Using
        End Using
    End Sub
    <Fact>
    Public Sub ForeignCurrencyPaymentAtAnotherRateThanItsInvoiceBooksARateDifference()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim eur = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='EUR'"))
            Dim bank = NewDesk(os, eLiquidAssetsType.NormalBank)
            bank.CurrencyName = eur
            Dim customer = os.CreateObject(Of Customers)()
            customer.FullName = NewName()
            Dim receivable = Account(os, "311" & bank.ShortName)
            ' The rate difference accounts of the year, in the parameters the program reads (the first there is).
            Dim parameter = If(os.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1")), os.CreateObject(Of GLHeader_RateDiffParameter)())
            ' If this year already has an entry, its accounts are kept; the check reads the win
            ' account from year either way.
            Dim year = parameter.GLHeader_RateDiffParameterYear.Cast(Of GLHeader_RateDiffParameterYear)().FirstOrDefault(Function(y) y.AccountYear = Today.Year)
            If year Is Nothing Then
                year = os.CreateObject(Of GLHeader_RateDiffParameterYear)()
                year.GLHeader_RateDiffParameter = parameter
                year.AccountYear = Today.Year
                year.ChartOfAccounts_RateDiff_Win = Account(os, "976" & bank.ShortName)
                year.ChartOfAccounts_RateDiff_Loss = Account(os, "876" & bank.ShortName)
            End If
            ' The customer's invoice item: 100 EUR booked at 390; the bank receives the 100 EUR at 400.
            Dim document = PaidAtAnotherRate(os, bank, customer, receivable)
            os.CommitChanges()
            ' The rate difference action runs on the bank document's detail view after the commit.
            Run(Of GLBankVC)(window, app.CreateDetailView(os, "GLBank_DetailView", True, document), "aGenerateGLBankRateDiff")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim difference = check.GetObjectByKey(Of GLBank)(document.Oid).GLHeader_RateDiff.GLRows.Cast(Of GLRows)().Single()
                ' 100 EUR at 400 less 100 EUR at 390: 40000 − 39000 = 1000.
                Assert.Equal(1000.0, difference.AmountHUF)
                ' The difference debits the receivable and credits the year's win account.
                Assert.Equal({receivable.Oid, year.ChartOfAccounts_RateDiff_Win.Oid}, {difference.DebitChartOfAccounts.Oid, difference.CreditChartOfAccounts.Oid})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PartnerCheckRebuildsTheItemOfAFinalizedInvoiceWithoutPaymentOption()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name = NewName()
            Dim invoice = os.CreateObject(Of InvoiceHeader)()
            invoice.DocumentNumber = name
            invoice.ConnectInfo = name
            invoice.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            invoice.Customers = os.CreateObject(Of Customers)()
            invoice.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='EUR'"))
            invoice.TotalBruttoDEV = 100
            ' 100 EUR for 39000 forint, so 39000 / 100 = 390, the rate asserted below.
            invoice.TotalBruttoHUF = 39000
            invoice.IsEditable = False
            ' The customer's item listed in the partner items, checked (rebuilt) from there.
            Dim item = os.CreateObject(Of PCIDetail)()
            item.CustomersFrom = invoice.CustomersFrom
            item.Customers = invoice.Customers
            item.PartnerType = ePartnerType.eReceivables
            ' Only the company, customer, partner type and ConnectInfo are set; the check fills
            ' the rest.
            item.ConnectInfo = name
            os.CommitChanges()
            ' Runs the check action on the item selected in the PCIDetail list view.
            RegistryChainTests.RunOnList(Of PCIDetailVC)(app, window, "PCIDetail_ListView", GetType(PCIDetail), {item}, "aPCICheckDetail")
            Using check = TestDatabase.NewObjectSpace(app)
                ' Single fails unless the check leaves exactly one item for this customer and
                ' ConnectInfo.
                Dim rebuilt = New XPCollection(Of PCIDetail)(check.Session, CriteriaOperator.Parse("Customers.Oid=? and ConnectInfo=?", invoice.Customers.Oid, name)).Single()
                ' The rebuilt item points to the invoice with the same ConnectInfo.
                Assert.Equal(invoice.Oid, rebuilt.InvoiceHeader.Oid)
                ' read back, the foreign item keeps its rate
                Assert.Equal({100.0, 39000.0, 390.0}, {rebuilt.BallanceDEV, rebuilt.BallanceHUF, rebuilt.CurrencyRate})
            End Using
        End Using
    End Sub
End Class
