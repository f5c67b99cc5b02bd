' Drives the program's own view controllers against the test database and checks what they
' persist. Each test builds its data in one object space and commits it. It then runs an action:
' directly, through a popup whose object a filler sets before it is accepted, or on a list
' selection. Results are read back through a fresh object space, so only committed state is
' asserted. Messages shown during a test collect in the shared dialogs, and the helpers
' SelectedNotTransferred and Fields prepare the bank transfer list and the telecom files.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module
Imports AlroNix.Module.Win

''' <summary>
''' The registry's side jobs: a telephone invoice split per phone (RegistryTelephoneVC), stale
''' tasks of a registry closed (RepairRegistryVC), a bank transfer blocked (RegistryBankTransferVC)
''' or exported (BankVC), the postal codes read from a workbook (ZIPHUVC) and a telecom bill's files
''' turned into proforma invoices (SOLLADORTelecomVC); through the program's own controllers.
''' </summary>
Public Class RegistryImportChainTests
    ''' <summary>
    ''' Shared with every test through TestDatabase, so messages left by an earlier test stay in it
    ''' until cleared.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    ''' <summary>
    ''' xUnit makes a new instance for each test, so clearing here leaves only this test's messages
    ''' for its assertions.
    ''' </summary>
    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>
    ''' Only creates the VAT in the given object space; it is stored when that space's CommitChanges
    ''' runs.
    ''' </summary>
    Private Shared Function NewVAT(ByVal os As XPObjectSpace, ByVal name As String, ByVal rate As Double) As VAT
        Dim v = os.CreateObject(Of VAT)()
        v.ShortName = name
        v.KeyValue = rate
        Return v
    End Function

    <Fact>
    Public Sub TelephoneInvoiceSplitPerPhoneMakesItsVATAndControllingRowsOnTheTechnicalContract()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New RegistryChainTests.Books(TestDatabase.NewObjectSpace(app))
            Dim registry = RegistryChainTests.TypedInvoice(app, window, books, False)
            ' Kept outside the object space below so that their UniqueObjects Oids can still be
            ' matched against the popup's rows after that space is disposed.
            Dim phones As New List(Of Phones)
            Using os = TestDatabase.NewObjectSpace(app)
                Dim p = os.CreateObject(Of RegistryTelephoneParameters)()
                p.CustomersFrom = os.GetObject(books.Type.CustomersFrom)
                p.VAT_DEFAULTVAT = os.GetObject(books.VAT)
                ' A zero-rate VAT named from the books' prefix, like the phone numbers below.
                p.VAT_NOVAT = NewVAT(os, "0" & books.Prefix, 0)
                p.Controlling_INTERNET = os.GetObject(books.Controlling(0))
                ' Internet and the 80 telephone share the first controlling row and the 20
                ' telephone takes the second, which the three controlling rows asserted below rest
                ' on.
                p.Controlling_TELEPHON_80 = os.GetObject(books.Controlling(0))
                p.Controlling_TELEPHON_20 = os.GetObject(books.Controlling(1))
                For Each number In {"1", "2"}
                    Dim phone = os.CreateObject(Of Phones)()
                    phone.PhoneNumber = number & books.Prefix
                    phones.Add(phone)
                Next
                os.CommitChanges()
            End Using
            ' Builds a popup filler. Rows are matched by their UniqueObjects Oid: the first phone
            ' gets the telephone gross and the second phone gets the internet gross.
            Dim fill = Function(amounts As Double()) New Action(Of View)(Sub(v)
                                                                             For Each row As RegistryTelephone In CType(v, DevExpress.ExpressApp.ListView).CollectionSource.List
                                                                                 If row.UniqueObjects.Oid = phones(0).UniqueObjects.Oid Then row.Amount_Brutto_TELEPHON = amounts(0)
                                                                                 If row.UniqueObjects.Oid = phones(1).UniqueObjects.Oid Then row.Amount_Brutto_INTERNET = amounts(1)
                                                                             Next
                                                                         End Sub)
            ' The split short of the invoice's 12700 is refused and books nothing.
            AcceptPopup(Of RegistryTelephoneVC)(app, window, "aControllRegistryTelephone", fill({10000.0, 2000.0}))
            ' The refusal is seen only as a shown message, captured by the dialogs.
            Assert.Contains(dialogs.Messages, Function(m) m IsNot Nothing AndAlso m.Contains("A felosztott összegek nem egyeznek"))
            ' The header still has the two financial rows of the typed invoice, so the refused
            ' split added none.
            Assert.Equal(2, TestDatabase.NewObjectSpace(app).GetObjectByKey(Of RegistryHeader)(registry.Oid).RegistryRowsFinancial.Count)
            ' 10000 + 2700 = 12700, equal to the invoice, so this split is accepted.
            AcceptPopup(Of RegistryTelephoneVC)(app, window, "aControllRegistryTelephone", fill({10000.0, 2700.0}))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim header = check.GetObjectByKey(Of RegistryHeader)(registry.Oid)
                ' Internet 2700 and 70% of the telephone at the default VAT, 30% at no VAT.
                Assert.Equal({3000.0, 9700.0}, header.RegistryRowsFinancial.Cast(Of RegistryRowsFinancial)().Select(Function(r) r.BruttoAmount).OrderBy(Function(a) a).ToArray())
                ' Telephone 10000 splits into 7000 and 3000; 7000 plus the internet's 2700 gives
                ' the 9700 row at the default VAT, and 3000 is the no-VAT row.
                Dim controlling = header.RegistryRowsFinancialControlling.Cast(Of RegistryRowsFinancialControlling)().ToList()
                Assert.Equal(3, controlling.Count)
                ' The second phone carries only internet, so exactly one controlling row belongs
                ' to it.
                Assert.Equal(2126.0, controlling.Single(Function(r) r.UniqueObjects.Oid = phones(1).UniqueObjects.Oid).Amount)
                Assert.Equal(books.Technical.Oid, controlling(0).ContractRows.Contracts.ContractTemplate.Oid)
                ' A remaining net within half a unit of a cent of zero means the split allocated
                ' the whole invoice.
                Assert.InRange(Math.Abs(header.NettoAmountRemaining), 0, 0.005)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RepairClosesTheOpenTasksOfAnEarlierStepOfTheSelectedTasksRegistry()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim books = New RegistryChainTests.Books(TestDatabase.NewObjectSpace(app))
            Dim registry = RegistryChainTests.TypedInvoice(app, window, books)
            ' Moving the registry past its first step makes step index 1 an earlier step than the
            ' current one.
            Assert.True(AcceptPopup(Of AlroNix.Module.RegistryVC)(app, window, "aRegistryGotoNextStep"))
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim header = os.GetObjectByKey(Of RegistryHeader)(registry.Oid)
            ' A task left open on the first step beside the current step's task.
            Dim stale = os.CreateObject(Of RegistryTasks)()
            stale.RegistryHeader = header
            stale.Subject = "stale"
            ' The stale task is put on step index 1 of the same workflow system, while the
            ' header's current step is a later one.
            stale.CurrentWorkflowSystemSteps = os.FindObject(Of WorkflowSystemSteps)(CriteriaOperator.Parse("WorkflowSystem.Oid=? And StepIndex=1", books.Type.WorkflowSystem.Oid))
            os.CommitChanges()
            ' Single needs exactly one open task on the current step; the stale task is excluded
            ' because its step differs.
            Dim current = header.RegistryTasks.Cast(Of RegistryTasks)().Single(Function(t) t.CurrentWorkflowSystemSteps Is header.CurrentWorkflowSystemSteps AndAlso t.Status <> DevExpress.Persistent.Base.General.TaskStatus.Completed)
            ' Only the current task is selected, yet the stale task on the earlier step is the one
            ' expected to close.
            RegistryChainTests.RunOnList(Of AlroNix.Module.Win.RepairRegistryVC)(app, window, "RegistryTasks_ListView_Not_Completed_Full", GetType(RegistryTasks), {current}, "aRepairRegistryTask")
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(DevExpress.Persistent.Base.General.TaskStatus.Completed, check.GetObjectByKey(Of RegistryTasks)(stale.Oid).Status)
                Assert.NotEqual(DevExpress.Persistent.Base.General.TaskStatus.Completed, check.GetObjectByKey(Of RegistryTasks)(current.Oid).Status)
            End Using
        End Using
    End Sub

    ''' <summary>A bank transfer of a typed invoice (to the partner's bank account), selected in the list of the not transferred ones shown in the window.</summary>
    Private Shared Function SelectedNotTransferred(ByVal app As XafApplication, ByVal window As Window) As RegistryBankTransfer
        ' Creates a typed invoice and a bank transfer for it with a new partner account. It then
        ' shows the not transferred list in the window with that transfer selected, so the
        ' window's controllers act on it.
        Dim books = New RegistryChainTests.Books(TestDatabase.NewObjectSpace(app))
        Dim registry = RegistryChainTests.TypedInvoice(app, window, books)
        Dim transfer As RegistryBankTransfer
        Using os = TestDatabase.NewObjectSpace(app)
            transfer = os.CreateObject(Of RegistryBankTransfer)()
            transfer.RegistryHeader = os.GetObjectByKey(Of RegistryHeader)(registry.Oid)
            transfer.RegistryHeader.F_CustomerBankAccounts = os.CreateObject(Of CustomerBankAccounts)()
            transfer.RegistryHeader.F_CustomerBankAccounts.AccountNumber = "11773016-12345678-00000000"
            transfer.DatePayment = Today
            os.CommitChanges()
        End Using
        Dim id = "RegistryBankTransfer_ListView_Not_Transfered"
        Dim os2 = TestDatabase.NewObjectSpace(app)
        ' The list row is found by the transfer's Oid, so the view row and the transfer share
        ' their key.
        Dim row = os2.FindObject(Of RegistryBankTransferView)(CriteriaOperator.Parse("Oid=?", transfer.Oid))
        ' The same id names both the list view and its collection source.
        Dim list = app.CreateListView(id, app.CreateCollectionSource(os2, GetType(RegistryBankTransferView), id), True)
        window.SetView(list)
        list.SetSelection({row})
        Return transfer
    End Function

    <Fact>
    Public Sub BlockMarksTheNotTransferredBankTransferOfTheListBlocked()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim transfer = SelectedNotTransferred(app, window)
            ' The controller is Friend to its module: its action is found among the window's controllers.
            window.Controllers.SelectMany(Function(c) c.Actions).OfType(Of SimpleAction)().Single(Function(a) a.Id = "aBlockBankTransfer").DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                ' Read back through a new object space, so the block must have been committed.
                Assert.True(check.GetObjectByKey(Of RegistryBankTransfer)(transfer.Oid).IsBlocked)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TransferOrderFileOfTheExportIsNamedByTheHourOfTheDay()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim transfer = SelectedNotTransferred(app, window)
            ' Taken before the export and again after it, so a minute passing during the export
            ' still matches.
            Dim hours = {Now.ToString("HHmm")}
            Assert.True(AcceptPopup(Of BankVC)(app, window, "aSaveElectraHUF", Sub(v)
                                                                                 Dim p = CType(v.CurrentObject, BankParameterDEV)
                                                                                 p.CurrencyName = p.Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                                                                                 p.BankInformation = New BankInformation(p.Session) With {.AccountNumber = "10918001-00000012-34567890"}
                                                                                 ' The export file is written to the temp folder,
                                                                                 ' where it is deleted below.
                                                                                 p.FolderName = IO.Path.GetTempPath()
                                                                             End Sub))
            hours = {hours(0), Now.ToString("HHmm")}
            ' the hour of the day (00-23) before the minute, as in ..._202612152111.HUF
            Dim name = TestDatabase.NewObjectSpace(app).GetObjectByKey(Of RegistryBankTransfer)(transfer.Oid).BankSavedFileName
            ' Deleted before the assertion, so the file is removed even when the assertion fails.
            IO.File.Delete(IO.Path.Combine(IO.Path.GetTempPath(), name))
            ' The name ends in HHmm followed by ".HUF"; for "..._202612152111.HUF" the last 8
            ' characters are "2111.HUF" and their first 4 are "2111".
            Assert.Contains(name.Substring(name.Length - 8, 4), hours)
        End Using
    End Sub

    <Fact>
    Public Sub PostalCodesAreReadFromTheWorkbooksFirstSheetSkippingEmptyAndHeadingRows()
        ' A unique file name in the temp folder, so tests do not overwrite each other's workbooks.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Dim zip = "2000"
        Using book As New ClosedXML.Excel.XLWorkbook()
            Dim sheet = book.AddWorksheet("Munka1")
            ' Each row is paired with its 1-based sheet row: heading, one postal code, a row with
            ' an empty code and a row whose code is "ZIP".
            For Each r In {({"Irsz", "Telepules", "Megye"}), ({zip, "Szentendre", "Pest"}), ({"", "x", "y"}), ({"ZIP", "x", "y"})}.Select(Function(v, i) Tuple.Create(v, i + 1))
                For c = 0 To 2
                    ' Cell rows and columns are 1-based, hence c + 1.
                    sheet.Cell(r.Item2, c + 1).Value = r.Item1(c)
                Next
            Next
            book.SaveAs(file)
        End Using
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' PickingFile answers the action's file dialog with this workbook while the action
            ' runs on a ZIPHU list.
            dialogs.PickingFile(file, Sub() Run(Of ZIPHUVC)(window, app.CreateListView(os, GetType(ZIPHU), True), "aAddress_LoadZIPHUFromXLS"))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim read = check.FindObject(Of ZIPHU)(CriteriaOperator.Parse("Zip=?", zip))
                Assert.Equal("Szentendre", read.City)
                Assert.Equal("Pest", read.County)
                ' The "ZIP" row is taken as a heading and stores no postal code.
                Assert.Null(check.FindObject(Of ZIPHU)(CriteriaOperator.Parse("Zip='ZIP'")))
                ' The county column is also stored as a Country object of that name.
                Assert.NotNull(check.FindObject(Of DevExpress.Persistent.BaseImpl.Country)(CriteriaOperator.Parse("Name='Pest'")))
            End Using
        End Using
    End Sub

    ''' <summary>A file of the lines, each of its fields at its place (the rest empty), as the telecom's export writes them.</summary>
    Private Shared Function Fields(ByVal os As XPObjectSpace, ByVal name As String, ByVal count As Integer, ByVal lines As Dictionary(Of Integer, String)()) As DevExpress.Persistent.BaseImpl.FileData
        ' Each line maps a column index to its value. The columns 0 to count - 1 are joined with
        ' ";" and missing ones are left empty, so count 3 with {0:"a", 2:"c"} gives "a;;c". Lines
        ' are joined with CRLF and the text ends with one.
        Dim text = String.Join(vbCrLf, lines.Select(Function(l) String.Join(";", Enumerable.Range(0, count).Select(Function(i) If(l.ContainsKey(i), l(i), "")))))
        ' Created in the object space's session, so it is stored with that space's commit.
        Dim file = New DevExpress.Persistent.BaseImpl.FileData(os.Session)
        ' The text is turned into bytes with Encoding.Default, the runtime's default encoding.
        file.LoadFromStream(name, New IO.MemoryStream(System.Text.Encoding.Default.GetBytes(text & vbCrLf)))
        Return file
    End Function

    <Fact>
    Public Sub TelecomBillFilesAreImportedAndMadeProformaInvoicesOfTheirCustomer()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Six hex characters make the names of this test's objects unique.
            Dim name = Guid.NewGuid().ToString("N").Substring(0, 6)
            ' The 27 % VAT is created only when missing and is stored by the commit below.
            If os.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName='27 %'")) Is Nothing Then NewVAT(os, "27 %", 0.27)
            Dim customer = os.CreateObject(Of Customers)()
            customer.FullName = name
            Dim number = New Random().Next(1000, 99999)
            ' The invoices file carries only number; the imported header row is expected to show
            ' 200000 + number, this customer's number.
            customer.CustomerNumber = (200000 + number).ToString()
            Dim kind = os.CreateObject(Of SOLLADORTelecomInvoiceType)()
            kind.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            kind.InvoiceType = os.CreateObject(Of InvoiceType)()
            kind.InvoiceType.ShortName = name
            kind.InvoiceType.NumberGeneratorProforma = TestDatabase.Generator(os, "P" & name)
            kind.PaymentOption = os.CreateObject(Of PaymentOption)()
            kind.PaymentOption.ShortName = name
            Dim header = os.CreateObject(Of SOLLADORImportHeader)()
            header.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            header.CustomersFrom.FullName = name
            ' One items line: code in column 0, name in 4, unit in 8, VAT code in 13, and values
            ' in columns 59 and 60.
            Dim item = Function(code As String, full As String, unit As String, vat As String) New Dictionary(Of Integer, String) From {{0, code}, {4, full}, {8, unit}, {13, vat}, {59, "piece"}, {60, full & " EN"}}
            ' First an items file naming a VAT code whose VAT (25 %) the business stock lacks.
            header.FileItems = Fields(os, "items.csv", 61, {item("TEL", "Telefon", "db", "W27"), item("NET", "Internet", "ho", "W25")})
            ' Lines typed 0 to 4: a header with the number, period and currency, item lines with a
            ' code (column 29), quantity (32) and price (36), and text lines in column 39.
            header.FileInvoices = Fields(os, "invoices.csv", 40, {
                New Dictionary(Of Integer, String) From {{0, "0"}, {2, number.ToString()}, {3, "2026.11"}, {16, "HUF"}, {17, "1.00"}, {18, "15"}},
                New Dictionary(Of Integer, String) From {{0, "1"}, {29, "TEL"}, {32, "2"}, {36, "1500"}},
                New Dictionary(Of Integer, String) From {{0, "2"}, {39, "06301234567"}},
                New Dictionary(Of Integer, String) From {{0, "3"}, {29, "NET"}, {32, "1"}, {36, "5000"}},
                New Dictionary(Of Integer, String) From {{0, "4"}, {39, "november"}}})
            os.CommitChanges()
            ' The detail view gets its Win controls before the import action runs on it.
            Dim view = app.CreateDetailView(os, "SOLLADORImportHeader_DetailView", True, header)
            window.SetView(view)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' The failing first import is expected only when no 25 % VAT exists in the database;
            ' otherwise this check is skipped.
            If os.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName='25 %'")) Is Nothing Then
                Assert.Contains("FA k", Assert.ThrowsAny(Of Exception)(Sub() Run(Of SOLLADORTelecomVC)(window, view, "aSOLLADORTelecomImports")).Message)
            End If
            ' Both items now name the VAT code of the 27 % VAT, so the import can resolve them.
            header.FileItems = Fields(os, "items.csv", 61, {item("TEL", "Telefon", "db", "W27"), item("NET", "Internet", "ho", "W27")})
            Run(Of SOLLADORTelecomVC)(window, view, "aSOLLADORTelecomImports")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = check.GetObjectByKey(Of SOLLADORImportHeader)(header.Oid).SOLLADORImportRows.Cast(Of SOLLADORImportRows)().OrderBy(Function(r) r.RowIndex).ToList()
                ' Sorted by RowIndex: one header row "H", then the two item rows "R".
                Assert.Equal({"H", "R", "R"}, rows.Select(Function(r) r.Col08).ToArray())
                Assert.Equal(customer.CustomerNumber, rows(0).Col01)
                ' Both item rows resolve their VAT code to the 27 % VAT.
                Assert.Equal({"27 %", "27 %"}, rows.Skip(1).Select(Function(r) r.Col06).ToArray())
            End Using
            ' The invoice popup needs its description set before it is accepted.
            Assert.True(AcceptPopup(Of SOLLADORTelecomVC)(app, window, "aSOLLADORCreateInvoice", Sub(v) CType(v.CurrentObject, SOLLADORInvoicePopup).Description = "november"))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim invoice = check.GetObjectByKey(Of SOLLADORImportHeader)(header.Oid).SOLLADORGeneratedInvoice.Cast(Of SOLLADORGeneratedInvoice)().Single().InvoiceHeader
                Assert.True(invoice.IsProforma)
                Assert.Equal(customer.Oid, invoice.Customers.Oid)
                Assert.False(String.IsNullOrEmpty(invoice.DocumentNumberProforma))
                Assert.Equal({1500.0, 5000.0}, invoice.InvoiceRows.Cast(Of InvoiceRows)().Select(Function(r) r.ListPriceHUF).OrderBy(Function(a) a).ToArray())
                ' 2 × 1500 + 1 × 5000 = 8000, so the quantities of columns 32 also reach the
                ' invoice rows.
                Assert.Equal(8000.0, invoice.InvoiceRows.Cast(Of InvoiceRows)().Sum(Function(r) r.QTT * r.ListPriceHUF))
            End Using
        End Using
    End Sub

    ''' <summary>An items file imported again with a VAT code the import does not know stops with its message: the item does not keep the VAT of the import before.</summary>
    <Fact>
    Public Sub ATelecomItemOfAnUnknownVATCodeDoesNotKeepTheVATOfTheImportBefore()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            If os.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName='27 %'")) Is Nothing Then NewVAT(os, "27 %", 0.27)
            Dim header = os.CreateObject(Of SOLLADORImportHeader)()
            header.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            ' An invoices file of one empty line, count 1, which is enough for the items import
            ' run here.
            header.FileInvoices = Fields(os, "invoices.csv", 1, {})
            Dim view = app.CreateDetailView(os, "SOLLADORImportHeader_DetailView", True, header)
            window.SetView(view)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' An items file of one line holding only the code and the given VAT code.
            Dim item = Function(code As String) Fields(os, "items.csv", 61, {New Dictionary(Of Integer, String) From {{0, "TEL"}, {13, code}}})
            header.FileItems = item("W27")
            ' The first import, with a known code, must succeed for the second run to be a
            ' re-import.
            Run(Of SOLLADORTelecomVC)(window, view, "aSOLLADORTelecomImports")
            header.FileItems = item("W99")
            ' The unknown code stops the re-import with its message.
            Assert.Contains("FA k", Assert.ThrowsAny(Of Exception)(Sub() Run(Of SOLLADORTelecomVC)(window, view, "aSOLLADORTelecomImports")).Message)
        End Using
    End Sub
End Class
