' Builds a complete incoming-invoice setup and drives it through the program's controllers. Books
' creates a uniquely prefixed registry type with a three-step workflow, a supplier, a 27% VAT, two
' controlling numbers and matching contract rows. TypedInvoice types a 12700 HUF gross invoice
' with its VAT rows and, optionally, its controlling rows. ToBookingStep and MarkReady then bring
' the invoice to booking, in that order. The tests combine these helpers and check GL rows, the
' trial balance, the partner balance, send-back, technical contracts, row-list actions, tasks and
' currency rates. Every result is read back in a fresh object space, so only committed data
' counts.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module

''' <summary>
''' The registry chain past its workflow: an incoming invoice with VAT and controlling rows typed,
''' stepped to its booking step, booked from the registry booking list (BookEntryVC), and the
''' trial balance reading the GL rows it made; through the program's own controllers.
''' </summary>
Public Class RegistryChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        ' xUnit makes a new instance of the class for each test. Clearing here drops dialog
        ' messages collected by earlier tests before this one runs.
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>Selects the objects in the list view and runs the controller's simple action there.</summary>
    Friend Shared Sub RunOnList(Of T As Controller)(ByVal app As XafApplication, ByVal window As Window, ByVal viewId As String, ByVal type As Type, ByVal selected As Object(), ByVal id As String)
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim list = app.CreateListView(viewId, app.CreateCollectionSource(os, type, viewId), True)
        window.SetView(list)
        ' The given objects may come from another object space. GetObject maps each one into the
        ' list's own object space, so the selection matches the list's objects before the action
        ' runs.
        list.SetSelection(selected.Select(Function(o) os.GetObject(o)).ToArray())
        Run(Of T)(window, list, id)
    End Sub

    ''' <summary>
    ''' Creates an unsaved account for the current year, with the given string as both its number
    ''' and its name. Callers append the prefix so the numbers stay unique.
    ''' </summary>
    Private Shared Function Account(ByVal os As XPObjectSpace, ByVal number As String) As ChartOfAccounts
        Dim a = os.CreateObject(Of ChartOfAccounts)()
        a.AccountYear = Today.Year
        a.AccountNumber = number
        a.Name = number
        Return a
    End Function

    ''' <summary>
    ''' A new company's incoming invoice type (VAT check, controlling check, booking step ready for import),
    ''' a supplier with its account, a 27% VAT and two controlling numbers with their accounts for this year.
    ''' </summary>
    Friend Class Books
        Public Type As RegistryType
        Public Supplier As Customers
        Public VAT As VAT
        ''' <summary>
        ''' Controlling(i) and ContractRows(i) belong together by position. TypedInvoice picks both
        ''' with the same index.
        ''' </summary>
        Public Controlling As New List(Of Controlling)
        Public ContractRows As New List(Of ContractRows)
        Public Technical As ContractTemplate
        Public Prefix As String

        Public Sub New(ByVal os As XPObjectSpace)
            ' Six hex characters of a new GUID are put on every name, number and account. This
            ' keeps tests that share one database from finding each other's records.
            Prefix = Guid.NewGuid().ToString("N").Substring(0, 6)
            Type = os.CreateObject(Of RegistryType)()
            Type.ShortName = "R" & Prefix
            Type.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            Type.CustomersFrom.FullName = Type.ShortName
            Type.NumberGenerator = os.CreateObject(Of NumberGenerator)()
            Type.NumberGenerator.ShortName = Type.ShortName
            Type.NumberGenerator.SerialNumberDigit = 4
            Type.RegistryDirection = eRegistryDirection.eInput
            Type.RegistryMainType = eRegistryMainType.eAccount
            Type.WorkflowSystem = os.CreateObject(Of WorkflowSystem)()
            Type.WorkflowSystem.ShortName = Type.ShortName
            Type.WorkflowSystem.CustomersFrom = Type.CustomersFrom
            Type.WorkflowSystem.PartnerType = ePartnerType.ePayabels
            ' The three steps come in order: VAT check, controlling check, and a last step. Only
            ' the last step is ready for import.
            For Each check In {eStepFinancialType.eCheckVAT, eStepFinancialType.eCheckControlling, eStepFinancialType.eNoCheck}
                Dim stepOf = os.CreateObject(Of WorkflowSystemSteps)()
                stepOf.WorkflowSystem = Type.WorkflowSystem
                stepOf.StepFinancialType = check
                ' The index is read after the step has been linked to the workflow. The tests
                ' below rely on the steps being indexes 1, 2 and 3, with the VAT step at 1 and
                ' booked invoices at 3.
                stepOf.StepIndex = Type.WorkflowSystem.WorkflowSystemSteps.Count
                stepOf.ShortName = stepOf.StepIndex & ". " & Type.ShortName
                stepOf.IsLastStep = check = eStepFinancialType.eNoCheck
                stepOf.IsReadyForImport = stepOf.IsLastStep
            Next
            Supplier = os.CreateObject(Of Customers)()
            Supplier.FullName = Type.ShortName
            Supplier.CustomersGLParameters = os.CreateObject(Of CustomersGLParameters)()
            Supplier.CustomersGLParameters.ShortName = Type.ShortName
            Dim year = os.CreateObject(Of CustomersGLParametersYear)()
            year.CustomersGLParameters = Supplier.CustomersGLParameters
            year.AccountYear = Today.Year
            ' The supplier's accounts for this year are 454 on the in side, which every booked row
            ' credits in the booking test, and 311 on the out side.
            year.ChartOfAccountsIn = Account(os, "454" & Prefix)
            year.ChartOfAccountsOut = Account(os, "311" & Prefix)
            VAT = os.CreateObject(Of VAT)()
            VAT.ShortName = Type.ShortName
            ' The rate is stored as a fraction. A gross of 6350 then splits into 5000 net and 1350
            ' VAT, since 6350 / 1.27 = 5000.
            VAT.KeyValue = 0.27
            VAT.ChartOfAccountsIn = Account(os, "466" & Prefix)
            VAT.ChartOfAccountsOut = Account(os, "467" & Prefix)
            For Each number In {"51", "52"}
                Dim c = os.CreateObject(Of Controlling)()
                c.Name = number & Prefix
                c.ChartOfAccounts = Account(os, number & Prefix)
                Controlling.Add(c)
            Next
            ' The supplier's contract, a row per controlling number, that the registry's controlling rows are written on.
            Dim huf = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            Dim contract = os.CreateObject(Of Contracts)()
            contract.CustomersFrom = Type.CustomersFrom
            contract.Customers = Supplier
            contract.ShortName = Type.ShortName
            contract.CurrencyName = huf
            Dim unit = os.CreateObject(Of Units)()
            unit.ShortName = "db" & Prefix
            For Each c In Controlling
                Dim r = os.CreateObject(Of ContractRows)()
                ' The first contract row is priced at 6000 and the second at 4000, in controlling
                ' order, so together they make the invoice's 10000 net.
                r.NettoPriceHUF = If(ContractRows.Count = 0, 6000, 4000)
                r.Contracts = contract
                r.ShortName = c.Name
                r.Units = unit
                r.CurrencyName = huf
                r.DateExecution = Today
                r.Controlling = c
                ContractRows.Add(r)
            Next
            ' The company's technical contract template, that controlling rows without a contract row are written on.
            Technical = os.CreateObject(Of ContractTemplate)()
            Technical.CustomersFrom = Type.CustomersFrom
            Technical.IsTechnical = True
            Technical.PartnerType = ePartnerType.ePayabels
            Technical.NumberGenerator = os.CreateObject(Of NumberGenerator)()
            Technical.NumberGenerator.ShortName = "T" & Prefix
            Technical.NumberGenerator.SerialNumberDigit = 4
            ' The unit DB, that a new contract row (the one written on the technical contract) takes.
            If os.FindObject(Of Units)(CriteriaOperator.Parse("ShortName='DB'")) Is Nothing Then os.CreateObject(Of Units)().ShortName = "DB"
            If os.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", Today.Year)) Is Nothing Then os.CreateObject(Of ChartOfAccountsYear)().AccountYear = Today.Year
            ' Everything in Books is committed here, so callers working in other object spaces can
            ' fetch it with GetObject.
            os.CommitChanges()
        End Sub
    End Class

    ''' <summary>An incoming invoice of 12700 HUF gross: two VAT rows and (controlling) two controlling rows on the supplier's contract rows, typed and added (To table) on its detail view.</summary>
    Friend Shared Function TypedInvoice(ByVal app As XafApplication, ByVal window As Window, ByVal books As Books, Optional ByVal controlling As Boolean = True) As RegistryHeader
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim registry = os.CreateObject(Of RegistryHeader)()
        registry.CustomersFrom = os.GetObject(books.Type.CustomersFrom)
        registry.Customers = os.GetObject(books.Supplier)
        registry.HRResponsible = os.CreateObject(Of HRPerson)()
        registry.ShortName = books.Type.ShortName
        registry.DocumentNumber = books.Type.ShortName
        registry.RegistryType = os.GetObject(books.Type)
        registry.F_AmountBruttoHUF = 12700
        registry.F_DateCreated = Today
        registry.F_PayMode = ePayMode.InCash
        registry.DocumentFile = New DevExpress.Persistent.BaseImpl.FileData(os.Session)
        registry.DocumentFile.LoadFromStream("invoice.pdf", New IO.MemoryStream({37, 80, 68, 70}))
        ' The invoice is committed before its detail view is made, so the actions below run on a
        ' saved invoice.
        os.CommitChanges()
        Dim view = app.CreateDetailView(os, "RegistryHeader_DetailView", True, registry)
        ' Two VAT gross amounts of 6350 add up to the 12700 gross. Each pass fills the header's
        ' row fields, and To table turns them into a VAT row, so the fields must be set again on
        ' every pass.
        For Each amount In {6350.0, 6350.0}
            registry.row_VAT = os.GetObject(books.VAT)
            registry.row_VAT_BruttoAmount = amount
            Run(Of RegistryFinancialVC)(window, view, "aToTable_RRF")
        Next
        ' Each pair is (amount, index): 6000 goes on contract row and controlling 0, and 4000 on
        ' contract row and controlling 1, matching the Books prices. When controlling is False, no
        ' controlling rows are typed and the 10000 net stays uncovered.
        For Each typed In If(controlling, {Tuple.Create(6000.0, 0), Tuple.Create(4000.0, 1)}, {})
            registry.row_RRFC_ContractRows = os.GetObject(books.ContractRows(typed.Item2))
            registry.row_RRFC_Amount = typed.Item1
            registry.row_RRFC_Controlling = os.GetObject(books.Controlling(typed.Item2))
            registry.row_RRFC_Note = "row " & typed.Item2
            Run(Of RegistryFinancialVC)(window, view, "aToTable_RRFC")
        Next
        Return registry
    End Function

    ''' <summary>Steps the registry from its first step (next-step popup) and its task on to the booking step.</summary>
    Friend Shared Sub ToBookingStep(ByVal app As XafApplication, ByVal window As Window, ByVal registry As RegistryHeader)
        Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistryGotoNextStep"))
        Dim os = TestDatabase.NewObjectSpace(app)
        ' The first step's popup leaves a not-started task. That task is found by registry and
        ' status, and its own next-step popup moves the invoice on.
        Dim task = os.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader.Oid=? and Status=?", registry.Oid, DevExpress.Persistent.Base.General.TaskStatus.NotStarted))
        window.SetView(app.CreateDetailView(os, "RegistryTasks_DetailView", True, task))
        Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistryTaskGotoNextStep"))
    End Sub

    ''' <summary>Marks the registry's VAT and controlling rows ready for booking, as the book-entry list's Ready for Book Entry does.</summary>
    Friend Shared Sub MarkReady(ByVal app As XafApplication, ByVal registry As RegistryHeader)
        ' Sets the ready flags directly in a separate object space and commits them. Booking fails
        ' without this step, as the test for unready rows shows.
        Using os = TestDatabase.NewObjectSpace(app)
            Dim header = os.GetObjectByKey(Of RegistryHeader)(registry.Oid)
            For Each row As RegistryRowsFinancial In header.RegistryRowsFinancial
                row.F_ReadyforBookEntryRows = True
            Next
            For Each row As RegistryRowsFinancialControlling In header.RegistryRowsFinancialControlling
                row.F_ReadyforBookEntryRows = True
            Next
            os.CommitChanges()
        End Using
    End Sub

    <Fact>
    Public Sub RegistryChain_InvoiceOnItsBookingStepIsBookedAndTheTrialBalanceReadsItsGLRows()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim registry = TypedInvoice(app, window, books)
            ToBookingStep(app, window, registry)
            MarkReady(app, registry)
            RunOnList(Of BookEntryVC)(app, window, "RegistryHeader_ListView_GLAccounts", GetType(RegistryHeader), {registry}, "aBookEntryPayables")
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim booked = os.GetObjectByKey(Of RegistryHeader)(registry.Oid)
            ' After booking, the invoice stands on step 3, the last step that Books made.
            Assert.Equal(3, booked.CurrentWorkflowSystemSteps.StepIndex)
            Assert.NotNull(booked.F_GLAccounts)
            Dim rows = New XPCollection(Of GLRows)(os.Session, CriteriaOperator.Parse("GLHeader.Oid=?", booked.F_GLAccounts.Oid)).ToList()
            Dim supplier = "454" & books.Prefix
            ' Worked numbers: VAT is 2 × 1350 = 2700, and the controlling rows are 6000 and 4000.
            ' All four rows credit the supplier's 454 account, and their total of 12700 equals the
            ' gross.
            Assert.Equal({1350.0, 1350.0, 4000.0, 6000.0}, rows.Select(Function(r) r.AmountHUF).OrderBy(Function(a) a).ToArray())
            Assert.All(rows, Sub(r) Assert.Equal(supplier, r.CreditChartOfAccounts.AccountNumber))
            ' The prefix is stripped so the comparison uses the base numbers: the VAT in-account
            ' 466 twice, and the controlling accounts 51 and 52.
            Assert.Equal({"466", "466", "51", "52"}, rows.Select(Function(r) r.DebitChartOfAccounts.AccountNumber.Replace(books.Prefix, "")).OrderBy(Function(a) a).ToArray())

            ' The trial balance covers the whole current year for the invoice's company.
            Dim balance = os.CreateObject(Of TrialBalanceHeader)()
            balance.CustomersFrom = os.GetObject(books.Type.CustomersFrom)
            balance.DateFrom = New Date(Today.Year, 1, 1)
            balance.DateTo = New Date(Today.Year, 12, 31)
            os.CommitChanges()
            Run(Of TrialBalanceVC)(window, app.CreateDetailView(os, "TrialBalanceHeader_DetailView", True, balance), "aTrialBalanceQuery")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim lines = New XPCollection(Of TrialBalance)(check.Session, CriteriaOperator.Parse("TrialBalanceHeader.Oid=?", balance.Oid)).ToDictionary(Function(l) l.AccountNumber.Replace(books.Prefix, ""))
                ' The 454 credit of 12700 is the sum of the four rows. The debits are 2700 + 6000
                ' + 4000 = 12700, so the last assertion can require both sides to be equal.
                Assert.Equal(12700.0, lines("454").CreditAmountHUF)
                Assert.Equal(2700.0, lines("466").DebitAmountHUF)
                Assert.Equal(6000.0, lines("51").DebitAmountHUF)
                Assert.Equal(4000.0, lines("52").DebitAmountHUF)
                Assert.Equal(lines.Values.Sum(Function(l) l.DebitAmountHUF), lines.Values.Sum(Function(l) l.CreditAmountHUF))
            End Using

            ' Partner balance: the supplier's items rebuilt (PCI check), then the open items query for the supplier.
            RunOnList(Of RegistryVC)(app, window, "RegistryHeader_ListView", GetType(RegistryHeader), {registry}, "aPCICheck_RegistryHeader")
            Dim query = os.CreateObject(Of PartnerAccountConnectionInfoQueryHeader)()
            query.ShortName = books.Prefix
            query.PartnerType = ePartnerType.ePayabels
            query.InfoType = eInfoType.eOpen
            ' The selected-customer row is linked to the query first. It is then reached through
            ' the query's collection at index 0 to set the supplier.
            os.CreateObject(Of PartnerAccountConnectionInfoQuerySelectedCustomers)().PartnerAccountConnectionInfoQueryHeader = query
            query.PartnerAccountConnectionInfoQuerySelectedCustomers(0).Customers = os.GetObject(books.Supplier)
            os.CommitChanges()
            Run(Of PartnerAccountConnectionInfoQueryVC)(window, app.CreateDetailView(os, "PartnerAccountConnectionInfoQueryHeader_DetailView", True, query), "aGenerateReport")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim open = New XPCollection(Of PartnerAccountConnectionInfoQueryRows)(check.Session, CriteriaOperator.Parse("PartnerAccountConnectionInfoQueryHeader.Oid=?", query.Oid)).Single()
                Assert.Equal(books.Supplier.Oid, open.Customers.Oid)
                ' Absolute values are compared, so the sign of the payable balance is not
                ' asserted.
                Assert.Equal(12700.0, Math.Abs(open.BallanceHUF))
                ' the invoice's own amount stays on its row (Create Rounding reads the rate from it)
                Assert.Equal(12700.0, Math.Abs(open.AmountHUF))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BookedOutgoingInvoiceBookedAgainIsBookedAnew()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim books = New Books(os)
            Dim invoice = os.CreateObject(Of InvoiceHeader)()
            invoice.CustomersFrom = books.Type.CustomersFrom
            invoice.Customers = books.Supplier
            invoice.DocumentNumber = books.Prefix
            Dim row = os.CreateObject(Of InvoiceRows)()
            row.InvoiceHeader = invoice
            row.Controlling = books.Controlling(0)
            row.ReadyforBookEntryRows = True
            Dim vat = os.CreateObject(Of InvoiceVATRows)()
            vat.InvoiceHeader = invoice
            vat.VAT = books.VAT
            vat.ReadyforBookEntryRows = True
            os.CommitChanges()
            ' booked, then booked again from the invoice booking list
            For i = 1 To 2
                RunOnList(Of BookEntryVC)(app, window, "InvoiceHeader_ListView_GLAccounts", GetType(InvoiceHeader), {invoice}, "aBookEntryReceiveables")
                Using check = TestDatabase.NewObjectSpace(app)
                    Dim booked = check.GetObjectByKey(Of InvoiceHeader)(invoice.Oid)
                    Assert.NotNull(booked.GLAccounts)
                    Assert.Equal(2, booked.GLAccounts.GLRows.Count)
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceWhoseRowsAreNotReadyIsNotBookedAndSaysWhy()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim registry = TypedInvoice(app, window, books)
            ToBookingStep(app, window, registry)
            ' MarkReady is skipped here, so booking must refuse. No GL document may be made, and
            ' an error text is kept on the invoice.
            RunOnList(Of BookEntryVC)(app, window, "RegistryHeader_ListView_GLAccounts", GetType(RegistryHeader), {registry}, "aBookEntryPayables")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim header = check.GetObjectByKey(Of RegistryHeader)(registry.Oid)
                Assert.Null(header.F_GLAccounts)
                Assert.Contains("nettó sora", header.F_BookEntryErrorString)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SendBackOpenedAndCancelledSavesNeitherTheTypedChangeNorASendBackRecord()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim registry = TypedInvoice(app, window, books, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The count is taken first, so the check compares against the records already in the
            ' shared database rather than against zero.
            Dim sentBack = os.GetObjects(Of DocumentSentBackView)().Count
            window.SetView(app.CreateDetailView(os, "RegistryHeader_DetailView", True, os.GetObject(registry)))
            ' This is an unsaved change on the view's object. Cancelling the popup must not commit
            ' it.
            CType(window.View.CurrentObject, RegistryHeader).ShortName = "typed, not saved"
            ' Send Back opens its popup on the saved first-step invoice, and the user cancels it
            Dim action = CType(window.GetController(Of RegistryVC)().Actions("aDocumentSentBack"), PopupWindowShowAction)
            Assert.True(action.Active.ResultValue)
            ' GetPopupWindowParams builds the popup as the action would show it, and DoCancel then
            ' closes it.
            action.GetPopupWindowParams()
            action.DoCancel()
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(books.Type.ShortName, check.GetObjectByKey(Of RegistryHeader)(registry.Oid).ShortName)
                Assert.Equal(sentBack, check.GetObjects(Of DocumentSentBackView)().Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ARegistryEntryWhoseWorkflowHasNoFirstStepIsNotOfferedSendBack()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim type = os.GetObject(New Books(TestDatabase.NewObjectSpace(app)).Type)
            ' The type gets a fresh workflow with no steps, so the invoice has no first step to be
            ' sent back to.
            type.WorkflowSystem = os.CreateObject(Of WorkflowSystem)()
            type.WorkflowSystem.ShortName = "W" & type.ShortName
            ' a registry entry made for a GL document (not editable), as GLAccounts.CreateRegistry makes it
            Dim header = os.CreateObject(Of RegistryHeader)()
            header.CustomersFrom = type.CustomersFrom
            header.IsEditable = False
            header.RegistryType = type
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, "RegistryHeader_DetailView", True, header))
            Assert.False(window.GetController(Of RegistryVC)().Actions("aDocumentSentBack").Active.ResultValue)
        End Using
    End Sub

    <Fact>
    Public Sub ControllingRowOnTheTechnicalContractIsKeptWithinTheControllingLimit()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim registry = TypedInvoice(app, window, books)
            ' The test relies on the window still showing the invoice's detail view from
            ' TypedInvoice. Setting the row fields on the registry fills what the action reads.
            Dim view = DirectCast(window.View, DetailView)
            registry.row_RRFC_Controlling = view.ObjectSpace.GetObject(books.Controlling(1))
            registry.row_RRFC_Note = "extra"
            ' The limit is 1000. An amount of 1500 exceeds it, so the action throws with the limit
            ' text. An amount of 1000 equals the limit and is accepted.
            registry.row_RRFC_Controlling.TechnicalContractLimit = 1000
            registry.row_RRFC_Amount = 1500
            Assert.Contains("Technikai limit", Assert.ThrowsAny(Of Exception)(Sub() Run(Of RegistryFinancialVC)(window, view, "aToTable_RRFC_With_TContract")).Message)
            registry.row_RRFC_Amount = 1000
            Run(Of RegistryFinancialVC)(window, view, "aToTable_RRFC_With_TContract")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = check.GetObjectByKey(Of RegistryHeader)(registry.Oid).RegistryRowsFinancialControlling.Cast(Of RegistryRowsFinancialControlling)().ToList()
                Dim extra = rows.Single(Function(r) r.Note = "extra")
                ' There are three rows: the two typed by TypedInvoice, plus the extra one on a new
                ' 1000 contract row under the technical template.
                Assert.Equal(3, rows.Count)
                Assert.Equal(1000.0, extra.ContractRows.NettoPriceHUF)
                Assert.Equal(books.Technical.Oid, extra.ContractRows.Contracts.ContractTemplate.Oid)
                ' The technical template has its own number generator with four digits, and the
                ' new contract must take a number starting with 0001.
                Assert.StartsWith("0001", extra.ContractRows.Contracts.DocumentNumber)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TechnicalContractFromACostRowWithoutControllingFailsAndLeavesTheSaveValidationOn()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim registry = TypedInvoice(app, window, books, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' A cost row of 1000 is made with no controlling set.
            Dim row = os.CreateObject(Of RegistryRowsFinancialControlling)()
            row.RegistryHeader = os.GetObjectByKey(Of RegistryHeader)(registry.Oid)
            row.Amount = 1000
            Dim view = app.CreateDetailView(os, "RegistryRowsFinancialControlling_DetailView", True, row)
            Assert.ThrowsAny(Of NullReferenceException)(Sub() Run(Of RegistryVC)(window, view, "aCreateTechnicalContractFromRegistry"))
            ' Even when the action fails, the persistence validation controller must stay active.
            Assert.True(window.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active)
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceCertifiedFromItsTaskOnTheTechnicalContractIsBookedAtOnce()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim registry = TypedInvoice(app, window, books, False)
            ' This invoice has no controlling rows. After its first step, the group popup
            ' certifies the task with controlling 0.
            Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistryGotoNextStep"))
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim id = "RegistryTasks_ListView_Not_Completed_Full"
            Dim list = app.CreateListView(id, app.CreateCollectionSource(os, GetType(RegistryTasks), id), True)
            window.SetView(list)
            list.SetSelection({os.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader.Oid=?", registry.Oid))})
            Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistryTaskGroupGotoNextStepWithGLAccount", Sub(v) CType(v.CurrentObject, RegistryTaskGoToNewtStepWithGLAccount).Controlling = v.ObjectSpace.GetObject(books.Controlling(0))))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim booked = check.GetObjectByKey(Of RegistryHeader)(registry.Oid)
                Assert.True(booked.CurrentWorkflowSystemSteps.IsLastStep)
                Dim rows = New XPCollection(Of GLRows)(check.Session, CriteriaOperator.Parse("GLHeader.Oid=?", booked.F_GLAccounts.Oid))
                ' Worked numbers: 1350 + 1350 VAT, plus the whole 10000 net on one row, gives
                ' 12700. The single controlling row sits on a contract made from the technical
                ' template.
                Assert.Equal({1350.0, 1350.0, 10000.0}, rows.Select(Function(r) r.AmountHUF).OrderBy(Function(a) a).ToArray())
                Dim certified = booked.RegistryRowsFinancialControlling.Cast(Of RegistryRowsFinancialControlling)().Single()
                Assert.Equal(books.Technical.Oid, certified.ContractRows.Contracts.ContractTemplate.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BankAccountMadeThroughTheHeadersLookupTakesItsCustomerAndIsHeldAfterSave()
        ' A real form hosts the view control, so the lookup editor has a created control whose
        ' popup can be opened.
        Using app = LoggedOnApplication(), form As New Windows.Forms.Form With {.Width = 1000, .Height = 800}
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim registry = os.CreateObject(Of RegistryHeader)()
            registry.Customers = os.GetObject(books.Supplier)
            registry.RegistryType = os.GetObject(books.Type)
            registry.F_PayMode = ePayMode.InTransfer
            Dim view = app.CreateDetailView(os, "RegistryHeader_DetailView", True, registry)
            Dim window = TestDatabase.Show(app, view)
            form.Controls.Add(CType(DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)), Windows.Forms.Control))
            form.Show()
            ' New, picked below the bank account lookup's open list, shows the new account in a window of its own
            Dim edit = CType(view.FindItem("F_CustomerBankAccounts"), DevExpress.ExpressApp.Win.Editors.LookupPropertyEditor).Control
            Dim list = CType(edit, Windows.Forms.Control).Controls.OfType(Of Windows.Forms.ComboBox)().Single()
            edit.ShowPopup()
            ' The lookup's combo has a single SingleChoiceAction item. Selecting it opens the new
            ' account in its own window, which is found among the open forms by the type of its
            ' object.
            list.SelectedItem = list.Items.OfType(Of SingleChoiceAction)().Single()
            Dim accountWindow = Windows.Forms.Application.OpenForms.OfType(Of DevExpress.ExpressApp.Win.ViewForm)().Single(Function(f) TypeOf f.Frame.View.CurrentObject Is CustomerBankAccounts).Frame
            Dim account = CType(accountWindow.View.CurrentObject, CustomerBankAccounts)
            ' The new account must take the invoice's supplier as its customer before anything is
            ' typed.
            Assert.Equal(books.Supplier.Oid, account.Customers.Oid)
            account.ShortName = "Account " & books.Prefix
            ' The account is saved and closed first, and then the invoice is saved. The reloaded
            ' header must still hold that account.
            accountWindow.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAndCloseAction.DoExecute()
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Dim held = check.GetObjectByKey(Of RegistryHeader)(registry.Oid).F_CustomerBankAccounts
                Assert.Equal("Account " & books.Prefix, held.ShortName)
                Assert.Equal(books.Supplier.Oid, held.Customers.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AnInvoicesFormOffersNewAndDeleteInItsRowListsOnAStepThatChecksItsRows()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim registry = TypedInvoice(app, window, books, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim header = os.GetObjectByKey(Of RegistryHeader)(registry.Oid)
            ' The invoice is put on its lowest-index step, and that step is changed to check VAT
            ' and controlling together, so both row lists follow the step's checks.
            header.CurrentWorkflowSystemSteps = header.RegistryType.WorkflowSystem.WorkflowSystemSteps.Cast(Of WorkflowSystemSteps)().OrderBy(Function(s) s.StepIndex).First()
            header.CurrentWorkflowSystemSteps.StepFinancialType = eStepFinancialType.eCheckVATPlusControlling
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, "RegistryHeader_DetailView", True, header))
            ' The view's controls are created so that the list property editors get frames whose
            ' controllers can be read.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(window.View, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim vat = CType(CType(window.View, DetailView).FindItem("RegistryRowsFinancial"), DevExpress.ExpressApp.Editors.ListPropertyEditor).Frame
            Dim controlling = CType(CType(window.View, DetailView).FindItem("RegistryRowsFinancialControlling"), DevExpress.ExpressApp.Editors.ListPropertyEditor).Frame
            ' The VAT rows cover the gross: no New, but Delete; the net is not yet on controlling rows: New and Delete.
            Assert.False(vat.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active)
            Assert.True(vat.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active)
            Assert.True(controlling.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active)
            Assert.True(controlling.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active)
            ' A higher gross typed leaves some of it to a new VAT row.
            header.F_AmountBruttoHUF = 13970
            Assert.True(vat.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active)
        End Using
    End Sub

    <Fact>
    Public Sub ANewControllingRowOnATasksFormTakesThatTasksInvoiceWhileAnotherTaskIsOpenInAnotherWindow()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim forms As New List(Of Window)
            Dim registries As New List(Of RegistryHeader)
            ' Two invoices are made without controlling rows, and each is moved past its first
            ' step. Each task is shown in its own window with its control created, the second one
            ' after the first.
            For Each i In {0, 1}
                Dim registry = TypedInvoice(app, window, books, False)
                registry.DocumentNumber &= i
                Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistryGotoNextStep"))
                Dim os = TestDatabase.NewObjectSpace(app)
                Dim task = os.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader.Oid=?", registry.Oid))
                forms.Add(Show(app, app.CreateDetailView(os, "RegistryTasks_DetailView", True, task)))
                DevExpress.ExpressApp.Win.WinViews.CreateViewControl(forms.Last().View, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
                registries.Add(registry)
            Next
            ' New on the first task's controlling rows, with the second task's form opened since
            Dim rows = CType(CType(forms(0).View, DetailView).FindItem("RegistryRowsFinancialControlling"), DevExpress.ExpressApp.Editors.ListPropertyEditor).Frame
            Dim shown As New ShowViewParameters()
            ' New is run on the first form's controlling list. The view it creates is shown so its
            ' object can be read.
            rows.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().[New](GetType(RegistryRowsFinancialControlling), shown)
            Dim row = CType(Show(app, shown.CreatedView).View.CurrentObject, RegistryRowsFinancialControlling)
            Assert.Equal(registries(0).Oid, row.RegistryHeader.Oid)
            ' 10000 is the 12700 gross less the 2 × 1350 VAT: the net not yet on controlling rows.
            ' The row must take the first task's invoice even though the second form was opened
            ' later.
            Assert.Equal(10000.0, row.Amount)
        End Using
    End Sub

    <Fact>
    Public Sub VATAndNextStepSetOnATaskAtItsVATStepGivesTheInvoiceItsVATRowAndMovesItOn()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim header = os.CreateObject(Of RegistryHeader)()
            header.RegistryType = os.GetObject(books.Type)
            ' The invoice is put straight on step 1, the VAT check step, with a 12700 gross and no
            ' VAT rows.
            header.CurrentWorkflowSystemSteps = header.RegistryType.WorkflowSystem.WorkflowSystemSteps.Cast(Of WorkflowSystemSteps)().Single(Function(s) s.StepIndex = 1)
            header.HRResponsible = os.CreateObject(Of HRPerson)()
            header.F_AmountBruttoHUF = 12700
            Dim task = os.CreateObject(Of RegistryTasks)()
            task.RegistryHeader = header
            os.CommitChanges()
            Dim id = "RegistryTasks_ListView_Not_Completed_Full"
            Dim list = app.CreateListView(id, app.CreateCollectionSource(os, GetType(RegistryTasks), id), True)
            window.SetView(list)
            list.SetSelection({task})
            ' The popup picks only the VAT. The row's 12700 gross comes from the invoice header.
            Assert.True(AcceptPopup(Of RegistryVC)(app, window, "aRegistrySetVATandNextStep", Sub(v) CType(v.CurrentObject, RegistryRowsFinancialPopup).VAT = v.ObjectSpace.GetObject(books.VAT)))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim moved = check.GetObjectByKey(Of RegistryHeader)(header.Oid)
                Assert.Equal(2, moved.CurrentWorkflowSystemSteps.StepIndex)
                Dim row = moved.RegistryRowsFinancial.Cast(Of RegistryRowsFinancial)().Single()
                Assert.Equal(books.VAT.Oid, row.VAT.Oid)
                Assert.Equal(12700.0, row.BruttoAmount)
                Dim newTask = check.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader.Oid=? and Status=?", header.Oid, DevExpress.Persistent.Base.General.TaskStatus.NotStarted))
                ' The new not-started task, now at step 2, must go to the same HR person as the
                ' invoice.
                Assert.Equal(header.HRResponsible.Oid, newTask.HRPerson.Oid)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AForeignCurrencyInvoiceExecutedOnASundayTakesTheCentralBankRateOfTheFridayBefore()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New Books(TestDatabase.NewObjectSpace(app))
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim eur = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='EUR'"))
            ' One rate flagged IsMNB, with an average of 390, is made valid from the Friday. No
            ' rate exists for the Sunday the invoice is executed on.
            Dim rate = os.CreateObject(Of CurrencyRate)()
            rate.CurrencyName = eur
            rate.IsMNB = True
            rate.DateValid = New Date(2001, 6, 1)
            rate.RateAverage = 390
            os.CommitChanges()
            Dim registry = os.CreateObject(Of RegistryHeader)()
            registry.RegistryType = os.GetObject(books.Type)
            window.SetView(app.CreateDetailView(os, "RegistryHeader_DetailView", True, registry))
            registry.F_CurrencyName = eur
            registry.F_AmountBruttoDEV = 100
            registry.F_DateExecution = New Date(2001, 6, 3)
            ' Worked numbers: 100 EUR × 390 = 39000 HUF. Setting the currency, the amount and the
            ' execution date alone fills in both the rate and the HUF gross.
            Assert.Equal(390.0, registry.F_CurrencyRate)
            Assert.Equal(39000.0, registry.F_AmountBruttoHUF)
        End Using
    End Sub
End Class
