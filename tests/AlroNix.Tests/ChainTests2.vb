' Each test commits its starting objects in an object space, shows a view for them in a window,
' runs the program's controller actions on that view, then reads the outcome back through a fresh
' object space. Popup actions go through RunPopup, which builds the popup's view, lets the test
' fill its object and executes the action against a throwaway popup window. ViewOf catches the
' view an action asks to show, so a chain can carry on in the view the program opened. Names from
' NewName keep one test's rows apart from those that other tests leave in the same database.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module

''' <summary>
''' Job chains of CRM and contracts, work sheets and support, fixed assets, assets handling's late
''' charges and the NAV invoice export, run through the program's own controllers on views of a
''' window, as a user's form would: objects are filled in code, the controllers' actions run on the view, results are read
''' back from the database.
''' </summary>
Public Class ChainTests2
    ''' <summary>
    ''' Returns "C" followed by the first 10 of the 32 hex digits a GUID formats to under "N", an
    ''' 11-character name that differs on each call; tests put it into names, subjects and document
    ''' numbers so they can find their own rows by criteria, or filter others out with StartsWith.
    ''' </summary>
    Private Shared Function NewName() As String
        Return "C" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>Runs the action; returns the view it asks to show.</summary>
    Private Shared Function ViewOf(ByVal action As ActionBase, ByVal run As Action) As DevExpress.ExpressApp.View
        ' Stays Nothing when the action raises Executed without asking for a view, or never raises
        ' it, so a caller can assert that no view was opened.
        Dim shown As DevExpress.ExpressApp.View = Nothing
        ' The lambda writes the captured local, so if Executed fires more than once during run,
        ' the last created view is the one returned.
        Dim handler As EventHandler(Of ActionBaseEventArgs) = Sub(s, e) shown = e.ShowViewParameters.CreatedView
        AddHandler action.Executed, handler
        run()
        ' Detached right after run, so later runs of the same action object do not write into this
        ' call's variable.
        RemoveHandler action.Executed, handler
        Return shown
    End Function

    ''' <summary>Runs a popup action as its OK button does: its view is filled, then Execute runs; returns the view the action asks to show.</summary>
    Private Shared Function RunPopup(ByVal action As PopupWindowShowAction, ByVal fill As Action(Of Object)) As DevExpress.ExpressApp.View
        ' GetPopupWindowParams builds the popup's view and its object; fill edits that object
        ' before Execute, as a user edits the popup's fields before pressing OK. The object is
        ' passed as Object, so callers cast it to the popup type they expect.
        Dim params = action.GetPopupWindowParams()
        fill(params.View.CurrentObject)
        Return ViewOf(action,
            Sub()
                ' DoExecute needs a window that holds the popup view, so a popup-context window is
                ' made for it and disposed once the action has run; the view the action asks to
                ' show is caught by ViewOf.
                Using popup = action.Application.CreateWindow(TemplateContext.PopupWindow, Nothing, False)
                    popup.SetView(params.View)
                    action.DoExecute(popup)
                End Using
            End Sub)
    End Function

    ''' <summary>The default GL category and the probability of 20 percent that a lead's qualification takes.</summary>
    Private Shared Sub QualificationMasterData(ByVal os As XPObjectSpace, ByVal name As String)
        ' A default GL category is created only when none exists yet, so later calls reuse the
        ' first one instead of adding another default.
        If os.FindObject(Of CustomersGLParameters)(CriteriaOperator.Parse("DefaultforBusiness=True")) Is Nothing Then
            Dim gl = os.CreateObject(Of CustomersGLParameters)()
            gl.ShortName = name
            gl.DefaultforBusiness = True
        End If
        ' A probability row of 20 is added on every call, under the caller's name.
        Dim p = os.CreateObject(Of CRM_Opportunities_Probability)()
        p.ShortName = name
        p.Probability = 20
    End Sub

    ''' <summary>A window with the detail view of a new saved lead of the company name.</summary>
    Private Shared Function LeadWindow(ByVal app As XafApplication, ByVal name As String) As Window
        ' The lead gets its own object space and is committed before its view is made, so
        ' qualification acts on a lead already stored in the database.
        Dim os1 = TestDatabase.NewObjectSpace(app)
        Dim lead = os1.CreateObject(Of CRM_Leads)()
        lead.FirstName = "Anna"
        lead.LastName = "Kiss"
        lead.CompanyName = name
        lead.City = "Pécs"
        lead.ZIP = "7621"
        lead.Street1 = name
        ' Country and first meeting are new objects, stored by the same CommitChanges as the lead.
        lead.Country = os1.CreateObject(Of DevExpress.Persistent.BaseImpl.Country)()
        lead.CRM_FirstMeet = os1.CreateObject(Of CRM_FirstMeet)()
        lead.EMail = name & "@example.test"
        os1.CommitChanges()
        ' The detail view is created with isRoot True on os1, and the window it is shown in
        ' supplies the controllers the callers use.
        Return Show(app, app.CreateDetailView(os1, "CRM_Leads_DetailView", True, lead))
    End Function

    ''' <summary>Qualify lead on a new lead of the company name with Contact and Create Opportunities ticked and Customers as given; returns the view it opens.</summary>
    Private Shared Function QualifiedForAnOpportunity(ByVal app As XafApplication, ByVal name As String, ByVal customers As Boolean) As DevExpress.ExpressApp.View
        ' The lead window's CRM_LeadsVC supplies aQualifiedLeads; the lambda ticks Contact and
        ' Create Opportunities and sets Customers from the argument, and the result is the view
        ' the action asks to show, or Nothing.
        Return RunPopup(LeadWindow(app, name).GetController(Of CRM_LeadsVC)().Actions("aQualifiedLeads"),
            Sub(q)
                CType(q, CRM_Leads_Qualification).Customers = customers
                CType(q, CRM_Leads_Qualification).Contact = True
                CType(q, CRM_Leads_Qualification).CreateOpportunities = True
            End Sub)
    End Function

    ''' <summary>
    ''' With Customers unticked, qualification opens no view but still marks the lead as qualified.
    ''' </summary>
    <Fact>
    Public Sub LeadQualifiedForAnOpportunityWithoutACustomerOpensNone()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Using os = TestDatabase.NewObjectSpace(app)
                QualificationMasterData(os, name)
                os.CommitChanges()
            End Using
            Assert.Null(QualifiedForAnOpportunity(app, name, False))
            Using os = TestDatabase.NewObjectSpace(app)
                ' Read back through a new object space, so the status checked is the committed one
                ' rather than the lead window's copy.
                Assert.Equal(eLeadStatus.Qualified, os.FindObject(Of CRM_Leads)(CriteriaOperator.Parse("CompanyName=?", name)).LeadStatus)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Follows a lead into an opportunity, then into a contract built from an offer's rows, then
    ''' into one proforma invoice for those contract rows.
    ''' </summary>
    <Fact>
    Public Sub QualifiedLeadOpensItsOpportunityWhoseContractRowsAreInvoiced()
        Dim name As String = NewName()
        Dim template, controlling, offerOid, fromOid As Guid
        Using app = TestDatabase.UpdatedApplication()
            Using os = TestDatabase.NewObjectSpace(app)
                QualificationMasterData(os, name)
                ' Template and controlling are kept as Oids because later steps run in other
                ' object spaces and sessions and must fetch them there by key.
                template = os.CreateObject(Of ContractTemplate)().Oid
                controlling = os.CreateObject(Of Controlling)().Oid
                Dim parameters = os.CreateObject(Of OfferOutParameters)()
                parameters.ShortName = name
                parameters.NumberGenerator = os.CreateObject(Of NumberGenerator)()
                parameters.NumberGenerator.ShortName = name
                Dim ownCompany = os.CreateObject(Of CustomersFrom)()
                ownCompany.Name = name
                fromOid = ownCompany.Oid
                Dim vat = os.CreateObject(Of VAT)()
                vat.ShortName = name
                ' VAT key 27 and unit "db" go onto each of the two offer rows below, 2 pieces at a
                ' list price of 1000 HUF each.
                vat.KeyValue = 27
                Dim units = os.CreateObject(Of Units)()
                units.ShortName = "db"
                Dim offer = os.CreateObject(Of OfferOutHeader)()
                offer.OfferOutParameters = parameters
                offer.PaymentOption = os.CreateObject(Of PaymentOption)()
                offer.PaymentOption.ShortName = name
                ' Two rows, design and build, whose names the contract rows and invoice rows are
                ' later checked against.
                For Each row As String In {"design", "build"}
                    Dim r = os.CreateObject(Of OfferOutRows)()
                    r.ShortName = row
                    r.QTT = 2
                    r.ListPriceHUF = 1000
                    r.Units = units
                    r.VAT = vat
                    offer.OfferOutRows.Add(r)
                Next
                offerOid = offer.Oid
                os.CommitChanges()
            End Using
            ' With Customers ticked the qualification opens the new opportunity, whose customer
            ' name and contact last name are asserted equal to the lead's company name and last
            ' name.
            Dim opportunityView = QualifiedForAnOpportunity(app, name, True)
            Dim opportunity = CType(opportunityView.CurrentObject, CRM_Opportunities)
            Assert.Equal(name, opportunity.Customers.Name)
            Assert.Equal("Kiss", opportunity.Contacts.LastName)

            ' the user picks the own company on the opportunity, then runs Create Contracts on its contract list
            Dim oos = opportunityView.ObjectSpace
            ' The own company is fetched into the opportunity view's object space, since the
            ' opportunity can only reference objects of its own object space.
            opportunity.CustomersFrom = oos.GetObjectByKey(Of CustomersFrom)(fromOid)
            oos.CommitChanges()
            ' The Contracts member lets a PropertyCollectionSource list the opportunity's
            ' contracts with the opportunity as master object, as its nested list does; the list
            ' view is created with isRoot False on oos, so it shares that object space.
            Dim member = DevExpress.ExpressApp.XafTypesInfo.Instance.FindTypeInfo(GetType(CRM_Opportunities)).FindMember("Contracts")
            Dim contracts = app.CreateListView("CRM_Opportunities_Contracts_ListView", New PropertyCollectionSource(oos, GetType(CRM_Opportunities), opportunity, member), False)
            ' aCRM_O_CreateContracts comes from the CRM_OpportunitiesVC of the window showing that
            ' nested list.
            Dim create = Show(app, contracts).GetController(Of CRM_OpportunitiesVC)().Actions("aCRM_O_CreateContracts")
            Dim contractView = RunPopup(create,
                Sub(c)
                    Dim pop = CType(c, CreateContracts_CustomizePupUp)
                    ' The popup object lives in its own Session, so template, controlling and
                    ' offer are fetched there by their saved Oids.
                    pop.ContractTemplate = pop.Session.GetObjectByKey(Of ContractTemplate)(template)
                    pop.Controlling = pop.Session.GetObjectByKey(Of Controlling)(controlling)
                    ' Contracts are made from the offer's header, with its rows taken over as
                    ' WithOfferInRows asks.
                    pop.CreateContractsFrom = eCreateContractsFrom.eOfferOutHeader
                    pop.OfferOutHeader = pop.Session.GetObjectByKey(Of OfferOutHeader)(offerOid)
                    pop.WithOfferInRows = True
                End Sub)
            Dim contract = CType(contractView.CurrentObject, Contracts)
            Assert.Equal(template, contract.ContractTemplate.Oid)
            Assert.Equal(name, contract.Customers.Name)
            contract.ShortName = name
            ' Saved through the standard Save action; the ShortName set just before gives the
            ' query below a unique value to find.
            Show(app, contractView).GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            Using os = TestDatabase.NewObjectSpace(app)
                Dim saved = os.FindObject(Of Contracts)(CriteriaOperator.Parse("ShortName=?", name))
                ' Names are sorted before comparing, so the order in which the rows come back does
                ' not matter.
                Assert.Equal({"build", "design"}, saved.ContractRows.Cast(Of ContractRows).Select(Function(r) r.ShortName).OrderBy(Function(n) n))
                ' Every contract row carries the controlling picked in the popup.
                Assert.All(saved.ContractRows.Cast(Of ContractRows), Sub(r) Assert.Equal(controlling, r.Controlling.Oid))
            End Using
            ' invoices from the contract rows, picked in the list of rows to invoice
            Dim ios = TestDatabase.NewObjectSpace(app)
            Dim bank = ios.CreateObject(Of BankInformation)()
            ios.GetObjectByKey(Of ContractTemplate)(template).InvoiceType = ios.CreateObject(Of InvoiceType)()
            ios.CommitChanges()
            ' Rows are queried through their contract's unique ShortName, so only this test's two
            ' rows get selected.
            Dim rows = ios.GetObjects(Of ContractRows)(CriteriaOperator.Parse("Contracts.ShortName=?", name))
            ' The list view is created with isRoot True on ios; the action comes from ContractsVC
            ' on its window, and the selection is set after the window is shown.
            Dim toInvoice = app.CreateListView(ios, "ContractRows_ListView_Invoice_Not_MileStone", True)
            Dim invoice = Show(app, toInvoice).GetController(Of ContractsVC)().Actions("aGenerateInvoicefromContractsRows")
            toInvoice.SetSelection(rows.ToList())
            ' The popup's bank account is the one just committed, fetched into the popup's
            ' Session; the view the action returns is not used.
            RunPopup(invoice, Sub(m) CType(m, ContractsRowsToInvoice).BankInformation = CType(m, ContractsRowsToInvoice).Session.GetObjectByKey(Of BankInformation)(bank.Oid))
            Using os = TestDatabase.NewObjectSpace(app)
                ' Each contract row's InvoiceRows reference points to the invoice row made from
                ' it.
                Dim invoiced = os.GetObjects(Of ContractRows)(CriteriaOperator.Parse("Contracts.ShortName=?", name)).Select(Function(r) r.InvoiceRows).ToList()
                Assert.Equal({"build", "design"}, invoiced.Select(Function(r) r.ShortName).OrderBy(Function(n) n))
                ' Both rows share one header object, so they went onto a single invoice, and that
                ' invoice is proforma.
                Assert.Same(invoiced(0).InvoiceHeader, invoiced(1).InvoiceHeader)
                Assert.True(invoiced(0).InvoiceHeader.IsProforma)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' After the first save of a new technical contract, its ContractRows list is shown, but rows
    ''' cannot be opened from it.
    ''' </summary>
    <Fact>
    Public Sub NewTechnicalContractsRowsShowAfterTheSaveThatNumbersItAndStayReadOnly()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim template = os.CreateObject(Of ContractTemplate)()
            template.NumberGenerator = Generator(os, NewName())
            template.IsTechnical = True
            Dim company = os.CreateObject(Of CustomersFrom)()
            Dim customer = os.CreateObject(Of Customers)()
            os.CommitChanges()
            ' The contract is created after the commit, so it is still new when its detail view is
            ' shown.
            Dim contract = os.CreateObject(Of Contracts)()
            Dim window = Show(app, app.CreateDetailView(os, "Contracts_DetailView", True, contract))
            ' A Windows Forms frame template around the window creates the view's controls, which
            ' the Visible check below reads.
            Using form As New DevExpress.ExpressApp.Win.FrameTemplate(CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy), window, False)
                contract.ContractTemplate = template
                contract.CustomersFrom = company
                contract.Customers = customer
                contract.ShortName = NewName()
                window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
                ' ContractRows is a nested list editor, and the parent of its control carries the
                ' visibility.
                Dim rows = CType(CType(window.View, DetailView).FindItem("ContractRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
                Assert.True(CType(rows.Control, System.Windows.Forms.Control).Parent.Visible)
                ' The nested list's frame has ListViewProcessCurrentObjectController switched off,
                ' so no row can be opened from the list.
                Assert.False(rows.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController)().Active)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Contracts_ListView_Technical lists a contract of a technical template and leaves out one
    ''' whose template is not technical.
    ''' </summary>
    <Fact>
    Public Sub ContractsTechnicalListsOnlyTheContractsOfATechnicalTemplate()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim made As New List(Of Contracts)
            ' made(0) is the technical contract, made(1) the other one.
            For Each technical In {True, False}
                Dim contract = os.CreateObject(Of Contracts)()
                contract.ContractTemplate = os.CreateObject(Of ContractTemplate)()
                contract.ContractTemplate.IsTechnical = technical
                contract.ShortName = NewName()
                made.Add(contract)
            Next
            os.CommitChanges()
            Dim listed = StorageChainTests.Navigated(app, "Contracts_ListView_Technical").CollectionSource.List.Cast(Of Contracts)().Select(Function(c) c.Oid).ToList()
            Assert.Contains(made(0).Oid, listed)
            Assert.DoesNotContain(made(1).Oid, listed)
        End Using
    End Sub

    ''' <summary>
    ''' aModifyContractData with Date Created ticked writes the popup's date into the selected
    ''' contract.
    ''' </summary>
    <Fact>
    Public Sub ModifyContractDataWithDateCreatedTickedSetsTheSelectedContractsCreationDate()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim contract = os.CreateObject(Of Contracts)()
            contract.ContractTemplate = os.CreateObject(Of ContractTemplate)()
            contract.ContractTemplate.IsTechnical = True
            contract.ShortName = NewName()
            contract.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            contract.Customers = os.CreateObject(Of Customers)()
            os.CommitChanges()
            Dim list = app.CreateListView(os, "Contracts_ListView_Technical", True)
            Dim window = Show(app, list)
            list.SetSelection({contract})
            ' The assertion needs AcceptPopup to return True; the lambda fills the popup's
            ' ContractModifyData before it is accepted.
            Assert.True(AcceptPopup(Of ContractsVC)(app, window, "aModifyContractData",
                Sub(v)
                    Dim data = CType(v.CurrentObject, ContractModifyData)
                    data.IsDateCreated = True
                    data.DateCreated = New Date(2031, 3, 4)
                End Sub))
            Using check = TestDatabase.NewObjectSpace(app)
                ' Read through a fresh object space, so the date checked is the one stored.
                Assert.Equal(New Date(2031, 3, 4), check.GetObjectByKey(Of Contracts)(contract.Oid).DateCreated)
            End Using
        End Using
    End Sub

    ''' <summary>Rows of a new contract (own company, customer, template with an invoice type, payment option), a row a date, in HUF unless told otherwise.</summary>
    Private Shared Function ContractRowsOf(ByVal os As XPObjectSpace, ByVal dates As Date(), Optional ByVal currencies As CurrencyName() = Nothing) As List(Of ContractRows)
        Dim contract = os.CreateObject(Of Contracts)()
        contract.ShortName = NewName()
        contract.ContractTemplate = os.CreateObject(Of ContractTemplate)()
        contract.ContractTemplate.InvoiceType = os.CreateObject(Of InvoiceType)()
        contract.ContractTemplate.InvoiceTypeCustomRate = contract.ContractTemplate.InvoiceType
        contract.CustomersFrom = os.CreateObject(Of CustomersFrom)()
        contract.Customers = os.CreateObject(Of Customers)()
        ' HUF is looked up, not created, so the database must already hold a currency of that
        ' short name, or the invoice currency is Nothing.
        contract.CurrencyName_Invoice = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        Dim payment = os.CreateObject(Of PaymentOption)()
        payment.ShortName = contract.ShortName
        Dim units = os.CreateObject(Of Units)()
        units.ShortName = contract.ShortName
        Dim vat = os.CreateObject(Of VAT)()
        vat.ShortName = contract.ShortName
        Dim rows As New List(Of ContractRows)
        For i = 0 To dates.Length - 1
            Dim r = os.CreateObject(Of ContractRows)()
            r.Contracts = contract
            r.PaymentOption = payment
            ' When currencies is given it needs at least as many entries as dates; entry i goes to
            ' row i.
            r.CurrencyName = If(currencies Is Nothing, contract.CurrencyName_Invoice, currencies(i))
            r.DateExecution = dates(i)
            r.ShortName = "row" & i
            r.Units = units
            r.VAT = vat
            r.NettoPriceHUF = 1000
            r.NettoPriceDEV = 10
            rows.Add(r)
        Next
        ' Contract and rows are committed before returning, so callers can select them in list
        ' views at once.
        os.CommitChanges()
        Return rows
    End Function

    ''' <summary>
    ''' Runs for both invoice actions, custom rate and plain: three rows dated 10:00, 11:00 and
    ''' 12:00 of one day in EUR, HUF and EUR become two invoices, one per currency.
    ''' </summary>
    <Fact>
    Public Sub ContractRowsOfADayAndCurrencyGoOnOneInvoiceWhateverTheirTimeOfDay()
        Using app = LoggedOnApplication()
            For Each ids In {New String() {"ContractRows_ListView_Invoice_CustomRate", "aGenerateInvoicefromContractsRowsCustomRate"}, New String() {"ContractRows_ListView_Invoice_Not_MileStone", "aGenerateInvoicefromContractsRows"}}
                Dim os = TestDatabase.NewObjectSpace(app)
                Dim huf = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                Dim eur = os.CreateObject(Of CurrencyName)()
                ' A new currency with a unique name on each pass, so the two passes do not share
                ' it.
                eur.ShortName = "E" & NewName()
                Dim rows = ContractRowsOf(os, {New Date(2031, 5, 6, 10, 0, 0), New Date(2031, 5, 6, 11, 0, 0), New Date(2031, 5, 6, 12, 0, 0)}, {eur, huf, eur})
                Dim list = app.CreateListView(os, ids(0), True)
                Dim window = Show(app, list)
                list.SetSelection(rows)
                ' no bank account picked
                AcceptPopup(Of ContractsVC)(app, window, ids(1), Sub(v) CType(v.CurrentObject, ContractsRowsToInvoice).CurrencyRate = 400)
                Using check = TestDatabase.NewObjectSpace(app)
                    ' Header Oids in row order: rows 0 and 2 are the EUR rows, row 1 is the HUF
                    ' row.
                    Dim headers = rows.Select(Function(r) check.GetObjectByKey(Of ContractRows)(r.Oid).InvoiceRows.InvoiceHeader.Oid).ToList()
                    Assert.Equal(headers(0), headers(2))
                    Assert.NotEqual(headers(0), headers(1))
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A milestone row's final invoice takes the date typed in the popup, 20 June, rather than the
    ''' row's own 6 May.
    ''' </summary>
    <Fact>
    Public Sub FinalInvoiceOfAMilestoneRowTakesTheDateOfItsPopup()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim row = ContractRowsOf(os, {New Date(2031, 5, 6)}).Single()
            ' The row is turned into a milestone row after the helper's commit and committed again
            ' before the milestone list is built.
            row.ContractRowsType = eContractRowsType.eMileStone
            row.MileStone = os.CreateObject(Of ContractMileStone)()
            os.CommitChanges()
            Dim list = app.CreateListView(os, "ContractRows_ListView_Invoice_MileStone", True)
            Dim window = Show(app, list)
            list.SetSelection({row})
            AcceptPopup(Of ContractsVC)(app, window, "aCreateFinalInvoiceFromContract", Sub(v) CType(v.CurrentObject, ContractRowsToFinalInvoice).DateExecution = New Date(2031, 6, 20))
            Using check = TestDatabase.NewObjectSpace(app)
                ' Only the date part is compared, so a time of day on the header does not matter.
                Assert.Equal(New Date(2031, 6, 20), check.GetObjectByKey(Of ContractRows)(row.Oid).InvoiceRows.InvoiceHeader.DateExecution.Date)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Cloning a row of 31 January twice on day 31 gives 28 February and 31 March, since 2031 is
    ''' not a leap year.
    ''' </summary>
    <Fact>
    Public Sub ContractRowsClonedMonthlyOnThe31stFallOnTheLastDayOfShorterMonths()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim made = ContractRowsOf(os, {New Date(2031, 1, 31)})
            Dim window = Show(app, app.CreateDetailView(os, "Contracts_DetailView", True, made(0).Contracts))
            ' The frame template creates the detail view's controls, so the nested ContractRows
            ' editor has a ListView and a Frame to act on.
            Using form As New DevExpress.ExpressApp.Win.FrameTemplate(CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy), window, False)
                Dim rows = CType(CType(window.View, DetailView).FindItem("ContractRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
                ' The row is selected as the nested list's own copy, fetched into that list's
                ' object space.
                rows.ListView.SetSelection({rows.ListView.ObjectSpace.GetObject(made(0))})
                RunPopup(rows.Frame.GetController(Of ContractsVC)().Actions("aCloneContractsRows"),
                    Sub(c)
                        CType(c, ContractRowsCloneView).DayOfExecution = eDayOfMonth.e31
                        ' ActionCount 2 adds two rows, which with the original makes the three
                        ' dates asserted below.
                        CType(c, ContractRowsCloneView).ActionCount = 2
                    End Sub)
            End Using
            Using check = TestDatabase.NewObjectSpace(app)
                ' All rows of the contract, the original included, as date parts in ascending
                ' order.
                Dim dates = check.GetObjects(Of ContractRows)(CriteriaOperator.Parse("Contracts.Oid=?", made(0).Contracts.Oid)).Select(Function(r) r.DateExecution.Date).OrderBy(Function(d) d)
                Assert.Equal({New Date(2031, 1, 31), New Date(2031, 2, 28), New Date(2031, 3, 31)}, dates)
            End Using
        End Using
    End Sub

    ''' <summary>An invoice of the NAV export's test period, final unless told otherwise.</summary>
    Private Shared Sub NewInvoice(ByVal os As XPObjectSpace, ByVal number As String, ByVal created As Date, ByVal editable As Boolean, ByVal proforma As Boolean)
        ' Both parties get an address and the invoice a payment option; nothing is committed here,
        ' the caller commits.
        Dim inv = os.CreateObject(Of InvoiceHeader)()
        inv.DocumentNumber = number
        inv.DateCreated = created
        inv.IsEditable = editable
        inv.IsProforma = proforma
        inv.CustomersFrom = os.CreateObject(Of CustomersFrom)()
        inv.CustomersFrom.Address1 = os.CreateObject(Of DevExpress.Persistent.BaseImpl.Address)()
        inv.Customers = os.CreateObject(Of Customers)()
        inv.Customers.Address1 = os.CreateObject(Of DevExpress.Persistent.BaseImpl.Address)()
        inv.PaymentOption = os.CreateObject(Of PaymentOption)()
    End Sub

    ''' <summary>
    ''' Exports March 2031: of five invoices only the two final ones dated in March are written, one
    ''' of them at 23:50 on the 31st, while the editable one, the proforma one and the April one are
    ''' left out.
    ''' </summary>
    <Fact>
    Public Sub NavInvoiceReportWritesTheFinalInvoicesOfThePeriod()
        Dim name As String = NewName()
        ' A folder under the temp path named after the test, so the export file of this run is the
        ' only file in it.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), name)
        Using app = TestDatabase.UpdatedApplication()
            Using os = TestDatabase.NewObjectSpace(app)
                NewInvoice(os, name & "-1", New Date(2031, 3, 2), False, False)
                ' Later than ToDate, which is the start of 31 March, yet expected in the export,
                ' so the whole last day belongs to the period.
                NewInvoice(os, name & "-2", New Date(2031, 3, 31, 23, 50, 0), False, False)
                NewInvoice(os, name & "-editable", New Date(2031, 3, 3), True, False)
                NewInvoice(os, name & "-proforma", New Date(2031, 3, 3), False, True)
                NewInvoice(os, name & "-april", New Date(2031, 4, 1), False, False)
                os.CommitChanges()
            End Using
            Dim ros = TestDatabase.NewObjectSpace(app)
            Dim report = ros.CreateObject(Of NAVInvoiceReport)()
            report.FromDate = New Date(2031, 3, 1)
            report.ToDate = New Date(2031, 3, 31)
            report.OutputPath = folder
            ' The report's detail view is created from ros and shown; the export is a simple
            ' action of NavInvoiceReportVC.
            Dim action = CType(Show(app, app.CreateDetailView(ros, report)).GetController(Of NavInvoiceReportVC)().Actions("aCreateNAVInvoiceReportXML"), SimpleAction)
            ' the output folder does not exist yet: the save rule stops the export
            Assert.Throws(Of DevExpress.Persistent.Validation.ValidationException)(Sub() action.DoExecute())
            ' With the folder in place, the same action passes validation and writes its file.
            IO.Directory.CreateDirectory(folder)
            action.DoExecute()
            ' Single requires the folder to hold exactly one file after the export.
            Dim xml = System.Xml.Linq.XDocument.Load(IO.Directory.GetFiles(folder).Single())
            ' Numbers are read from every element whose local name is szlasorszam, whatever its
            ' namespace, and only those starting with this test's name are kept, since other
            ' invoices of the period may be in the database.
            Dim numbers = xml.Descendants().Where(Function(x) x.Name.LocalName = "szlasorszam").Select(Function(x) x.Value).Where(Function(n) n.StartsWith(name))
            Assert.Equal({name & "-1", name & "-2"}, numbers)
        End Using
    End Sub

    ''' <summary>
    ''' A work sheet gets cost rows, is closed, fails to reopen without a reason, reopens with one,
    ''' and its cost rows are invoiced onto one proforma invoice.
    ''' </summary>
    <Fact>
    Public Sub WorkSheetClosedReopenedWithAReasonAndInvoicedFromItsCostRows()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim sheet = os.CreateObject(Of WorkSheet_Header)()
            sheet.Customers = os.CreateObject(Of Customers)()
            sheet.Customers.Name = name
            sheet.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            sheet.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            Dim units = os.CreateObject(Of Units)()
            Dim vat = os.CreateObject(Of VAT)()
            For Each work As String In {"repair", "test"}
                Dim row = os.CreateObject(Of WorkSheet_Rows)()
                row.ShortName = work
                ' Each of the two rows is 3 units of a service listed at 100 HUF that costs 60
                ' HUF.
                row.Quantity = 3
                row.Units = units
                row.Services = os.CreateObject(Of Services)()
                row.Services.VAT = vat
                row.Services.ListPriceHUF = 100
                row.Services.CostPriceHUF = 60
                sheet.WorkSheet_Rows.Add(row)
            Next
            Dim reason = os.CreateObject(Of WorkSheet_ReopenReason_Type)()
            reason.ShortName = name
            Dim invoiceType = os.CreateObject(Of InvoiceType)()
            ' The invoice type gets report data named after the test, created in the same Session.
            invoiceType.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = name}
            Dim payment = os.CreateObject(Of PaymentOption)()
            Dim bank = os.CreateObject(Of BankInformation)()
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "WorkSheet_Header_DetailView", True, sheet)
            Dim vc = Show(app, view).GetController(Of WorkSheet_VC)()
            CType(vc.Actions("aCreateWorksheetCostRows"), SimpleAction).DoExecute()
            Assert.Equal(2, sheet.Worksheet_CostRows.Count)
            ' Each cost row's difference is (100 − 60) × 3 = 120 HUF.
            Assert.All(sheet.Worksheet_CostRows.Cast(Of Worksheet_CostRows), Sub(r) Assert.Equal(120.0, r.DifferentHUF))
            CType(vc.Actions("aCloseWorkSheet"), SimpleAction).DoExecute()
            Assert.Equal(eWorkSheetState.eClosed, sheet.WorkSheetState)
            ' no reason type picked: the sheet stays closed
            RunPopup(vc.Actions("aReopenWorkSheet"), Sub(p) CType(p, ReopenWorkSheet_PopUp).Description = "forgot")
            Assert.Equal(eWorkSheetState.eClosed, sheet.WorkSheetState)
            RunPopup(vc.Actions("aReopenWorkSheet"),
                Sub(p)
                    ' The reason type is fetched into the popup's Session by its saved Oid.
                    CType(p, ReopenWorkSheet_PopUp).WorkSheet_ReopenReason_Type = CType(p, ReopenWorkSheet_PopUp).Session.GetObjectByKey(Of WorkSheet_ReopenReason_Type)(reason.Oid)
                    CType(p, ReopenWorkSheet_PopUp).Description = "one more row"
                End Sub)
            ' the invoice of the cost rows picked in the sheet's cost row list
            Dim costRows = CType(view.FindItem("Worksheet_CostRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            costRows.SetSelection(sheet.Worksheet_CostRows.Cast(Of Object).ToList())
            RunPopup(vc.Actions("aCreateInvoiceFromWorksheetCost"),
                Sub(p)
                    Dim pop = CType(p, CreateInvoiceFromWorksheetCost_PopUp)
                    pop.InvoiceType = pop.Session.GetObjectByKey(Of InvoiceType)(invoiceType.Oid)
                    pop.PaymentOption = pop.Session.GetObjectByKey(Of PaymentOption)(payment.Oid)
                    pop.BankInformation = pop.Session.GetObjectByKey(Of BankInformation)(bank.Oid)
                End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim saved = check.GetObjectByKey(Of WorkSheet_Header)(sheet.Oid)
                Assert.Equal(eWorkSheetState.eReopened, saved.WorkSheetState)
                Assert.Equal("one more row", saved.WorkSheet_ReopenReason.Cast(Of WorkSheet_ReopenReason).Single().Description)
                Dim invoiced = saved.Worksheet_CostRows.Cast(Of Worksheet_CostRows).Select(Function(r) r.InvoiceRows).ToList()
                ' Each invoice row totals list price times quantity, 100 × 3 = 300 HUF.
                Assert.All(invoiced, Sub(r) Assert.Equal(300.0, r.ListPriceHUF * r.QTT))
                ' Both invoice rows share one header, and that header is proforma.
                Assert.Same(invoiced(0).InvoiceHeader, invoiced(1).InvoiceHeader)
                Assert.True(invoiced(0).InvoiceHeader.IsProforma)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Typing a price into one of two selected cost rows recomputes that row alone.
    ''' </summary>
    <Fact>
    Public Sub CostRowPriceTypedWithTwoRowsSelectedRecomputesTheEditedRow()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim sheet = os.CreateObject(Of WorkSheet_Header)()
            sheet.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            For i = 1 To 2
                Dim row = os.CreateObject(Of Worksheet_CostRows)()
                row.ShortName = "row" & i
                ' Both rows start at 3 × 100 = 300 HUF out, bought at 60 each.
                row.QTT = 3
                row.FinalPriceHUF_In = 60
                row.FinalPriceHUF_Out = 100
                row.SumPriceHUF_Out = 300
                sheet.Worksheet_CostRows.Add(row)
            Next
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "WorkSheet_Header_DetailView", True, sheet)
            Show(app, view)
            ' A real form hosts the view's control and is shown, with one DoEvents pass, so the
            ' grid and its cells exist before they are edited.
            Using form As New System.Windows.Forms.Form With {.Width = 900, .Height = 700}
                form.Controls.Add(CType(DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)), System.Windows.Forms.Control))
                form.Show()
                System.Windows.Forms.Application.DoEvents()
                Dim costRows = CType(view.FindItem("Worksheet_CostRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
                ' The grid editor's Grid holds a DataGridView; its columns carry their GridColumn
                ' in Tag, and its rows carry their cost row.
                Dim table = CType(CType(costRows.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).Grid, System.Windows.Forms.Control).Controls.OfType(Of System.Windows.Forms.DataGridView)().Single()
                Dim price = table.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn)().Single(Function(c) CType(c.Tag, DevExpress.XtraGrid.Columns.GridColumn).FieldName = "FinalPriceHUF_Out")
                ' both rows selected, the price of the second typed in
                table.SelectAll()
                ' Setting the cell's Value takes the place of typing 150 into row2's
                ' FinalPriceHUF_Out cell.
                table.Rows.Cast(Of System.Windows.Forms.DataGridViewRow)().Single(Function(r) CType(r.Tag, Worksheet_CostRows).ShortName = "row2").Cells(price.Index).Value = "150"
            End Using
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = check.GetObjectByKey(Of WorkSheet_Header)(sheet.Oid).Worksheet_CostRows.Cast(Of Worksheet_CostRows)().OrderBy(Function(r) r.ShortName).ToList()
                ' row1 keeps 300, and row2 becomes 150 × 3 = 450.
                Assert.Equal({300.0, 450.0}, rows.Select(Function(r) r.SumPriceHUF_Out))
                ' row2's difference is 450 out minus 3 × 60 = 180 in, which gives 270.
                Assert.Equal(270.0, rows(1).DifferentHUF)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' In the subcontractor manage list, aReOpenWorksheetHeader fits a selection holding a closed
    ''' sheet and not one holding an open sheet.
    ''' </summary>
    <Fact>
    Public Sub OnlyAClosedWorkSheetIsOfferedForReopeningInTheManageList()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim opened = os.CreateObject(Of WorkSheet_Header)()
            ' Neither sheet is committed, so SelectionFits is checked on the objects as they stand
            ' in memory.
            Dim closed = os.CreateObject(Of WorkSheet_Header)()
            closed.WorkSheetState = eWorkSheetState.eClosed
            Dim list = app.CreateListView(os, "WorkSheet_Header_ListView_Subcontractor_Manage", True)
            Dim reopen = Show(app, list).GetController(Of WorkSheet_VC)().Actions("aReOpenWorksheetHeader")
            list.SetSelection({closed})
            Assert.True(reopen.SelectionFits(list))
            list.SetSelection({opened})
            Assert.False(reopen.SelectionFits(list))
        End Using
    End Sub
    ''' <summary>
    ''' The ready subcontractor list switches standard list controllers off; once the frame moves on
    ''' to a contacts list, they are active again.
    ''' </summary>
    <Fact>
    Public Sub LeavingTheReadySubcontractorListGivesTheNextViewItsListControllersBack()
        Using app = TestDatabase.UpdatedApplication()
            Dim window = Show(app, app.CreateListView(TestDatabase.NewObjectSpace(app), "WorkSheet_Header_ListView_Subcontractor_Ready", True))
            ' While the ready list is shown, the New controller is off.
            Assert.False(window.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active)
            window.SetView(app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(Contacts), True))
            ' the next view in the frame gets back what the list switched off under its key ""
            For Each c As Controller In {CType(window.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)(), Controller), window.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)(),
                                         window.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)(), window.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController)(),
                                         window.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)()}
                ' The controller's type name is the failure message, so a failing run names the
                ' controller that stayed off.
                Assert.True(c.Active(""), c.GetType().Name)
            Next
            ' The audit trail action of AuditTrailVC is active on the new view as well.
            Assert.True(window.GetController(Of AuditTrailVC)().Actions("aGetAuditTrail").Active)
        End Using
    End Sub
    ''' <summary>
    ''' A question gets a reply and a work sheet made from it, and is then closed; the reply, the
    ''' opened sheet and the closed state are checked in a fresh object space.
    ''' </summary>
    <Fact>
    Public Sub SupportQuestionGetsAReplyAWorkSheetAndIsClosed()
        Dim name As String = NewName()
        ' An updated application is made and disposed at once, before the sign-in service is
        ' switched on and the program's own application is created, set up and logged on.
        TestDatabase.UpdatedApplication().Dispose()
        TestDatabase.UseSignInService()
        Using app As AlroNixWindowsFormsApplication = AlroNixWindowsFormsApplication.CreateApplication()
            app.Setup()
            Assert.True(app.Logon(New ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "ALRONIX_TEST"}))
            ' the work sheet from the question is shown through the application's show-view strategy
            Dim shown As DevExpress.ExpressApp.View = Nothing
            ' A plain ShowViewStrategyBase replaces the application's strategy; its ViewShowing
            ' handler keeps the last view shown, which is the work sheet that the popup action
            ' below opens.
            app.ShowViewStrategy = New ShowViewStrategyBase(app)
            AddHandler app.ShowViewStrategy.ViewShowing, Sub(s, e) shown = e.ShowViewParameters.CreatedView
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim question = os.CreateObject(Of Question)()
            question.Subject = name
            question.Description = "The printer jams."
            question.Customers = os.CreateObject(Of Customers)()
            os.CommitChanges()
            Dim vc = Show(app, app.CreateDetailView(os, "Question_DetailView_Info", True, question)).GetController(Of QuestionVC)()
            ' The same aCreateReply action is given to ViewOf and run, so its Executed event
            ' yields the reply view.
            Dim replyView = ViewOf(vc.Actions("aCreateReply"), Sub() CType(vc.Actions("aCreateReply"), SimpleAction).DoExecute())
            CType(replyView.CurrentObject, Reply).Description = "Restart it."
            ' the reply's window has no Save actions; closing it saves the reply (its save prompt)
            Dim replySave = Show(app, replyView).GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)()
            ' The assertion pins the controller as inactive; the direct DoExecute that follows
            ' stands in for the save that the closing prompt performs.
            Assert.False(replySave.Active)
            replySave.SaveAction.DoExecute()

            Dim list = app.CreateListView(os, "Question_ListView", True)
            Dim fromQuestion = Show(app, list).GetController(Of QuestionVC)().Actions("aCreateWorkSheetfromQuestion")
            list.SetSelection({question})
            ' FindObject with no criteria takes some work sheet type in the popup's Session, so
            ' the database needs at least one.
            RunPopup(fromQuestion, Sub(p) CType(p, WorkSheetfromQuestion_PopUp).WorkSheetType = CType(p, WorkSheetfromQuestion_PopUp).Session.FindObject(Of WorkSheetType)(Nothing))
            ' shown holds the work sheet view caught by ViewShowing, and saving it stores the
            ' sheet in its opened state.
            Show(app, shown).GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()

            ' vc belongs to the question's detail view, whose aCloseQuestion popup receives the
            ' closing description.
            RunPopup(vc.Actions("aCloseQuestion"), Sub(p) CType(p, QuestionClosePopup).Description = "Solved.")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim saved = check.GetObjectByKey(Of Question)(question.Oid)
                Assert.Equal(eQuestionClosed.eClosed, saved.QuestionClosed)
                Assert.Equal("Restart it.", check.FindObject(Of Reply)(CriteriaOperator.Parse("Question.Oid=?", question.Oid)).Description)
                Assert.Equal(eWorkSheetState.eOpened, check.FindObject(Of WorkSheet_Header)(CriteriaOperator.Parse("Question.Oid=?", question.Oid)).WorkSheetState)
            End Using
        End Using
    End Sub
    ''' <summary>A new user in the Supporter role.</summary>
    Private Shared Function NewSupporter(ByVal os As XPObjectSpace) As DevExpress.Persistent.BaseImpl.User
        ' The user is not committed here; the caller commits it together with its other objects.
        Dim supporter = os.CreateObject(Of DevExpress.Persistent.BaseImpl.User)()
        supporter.UserName = NewName()
        ' An existing Supporter role is reused, otherwise a new one is made in the same Session,
        ' so calls after a commit do not add further roles of that name.
        supporter.Roles.Add(If(os.FindObject(Of DevExpress.Persistent.BaseImpl.Role)(CriteriaOperator.Parse("Name='Supporter'")), New DevExpress.Persistent.BaseImpl.Role(os.Session) With {.Name = "Supporter"}))
        Return supporter
    End Function
    <Fact>
    Public Sub SetUserResponsiblePopupListsOnlySupportersAndUsersOfSubcontractors()
        Using app = LoggedOnApplication()
            Dim name As String = NewName()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim supporter = NewSupporter(os)
            Dim contact = os.CreateObject(Of Contacts)()
            ' A contact's user, whose name ends in C; the contact's customer is made a
            ' subcontractor two lines below.
            contact.User = os.CreateObject(Of DevExpress.Persistent.BaseImpl.User)()
            contact.User.UserName = name & "C"
            contact.Customers = os.CreateObject(Of Customers)()
            os.CreateObject(Of Subcontractor)().Customers = contact.Customers
            ' A user with no role and no contact, whose name ends in O and must not be listed.
            os.CreateObject(Of DevExpress.Persistent.BaseImpl.User)().UserName = name & "O"
            Dim question = os.CreateObject(Of Question)()
            question.Subject = name
            os.CommitChanges()
            Dim list = app.CreateListView(os, "Question_ListView", True)
            Dim action = CType(Show(app, list).GetController(Of QuestionVC)().Actions("aSetUserResponsibleQuestion"), PopupWindowShowAction)
            list.SetSelection({question})
            ' The popup's list view is read without executing the action; its collection gives the
            ' user names offered.
            Dim users = CType(action.GetPopupWindowParams().View, DevExpress.ExpressApp.ListView).CollectionSource.List.Cast(Of DevExpress.Persistent.BaseImpl.User)().Select(Function(u) u.UserName).ToList()
            Assert.Contains(supporter.UserName, users)
            Assert.Contains(name & "C", users)
            Assert.DoesNotContain(name & "O", users)
        End Using
    End Sub
    ''' <summary>
    ''' After a popup cancelled on the first question, picking a supporter for the second question
    ''' sets only the second.
    ''' </summary>
    <Fact>
    Public Sub SetUserResponsibleAfterACancelledPopupGoesToTheQuestionSelectedSince()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim supporter = NewSupporter(os)
            Dim first = os.CreateObject(Of Question)()
            first.Subject = NewName()
            first.Description = "The printer jams."
            Dim second = os.CreateObject(Of Question)()
            second.Subject = NewName()
            second.Description = "The screen is dark."
            os.CommitChanges()
            Dim list = app.CreateListView(os, "Question_ListView", True)
            Dim action = CType(Show(app, list).GetController(Of QuestionVC)().Actions("aSetUserResponsibleQuestion"), PopupWindowShowAction)
            list.SetSelection({first})
            ' The popup is built while the first question is selected and then cancelled, as the
            ' user's Cancel would do.
            action.GetPopupWindowParams()
            action.DoCancel()
            list.SetSelection({second})
            Dim users = CType(action.GetPopupWindowParams().View, DevExpress.ExpressApp.ListView)
            ' The supporter is selected in the popup's list, matched by its unique user name.
            users.SetSelection(users.CollectionSource.List.Cast(Of DevExpress.Persistent.BaseImpl.User)().Where(Function(u) u.UserName = supporter.UserName).ToList())
            ' Executed as OK against a popup window that holds the users list, as RunPopup does,
            ' but with a selection instead of a filled object.
            Using popup = app.CreateWindow(TemplateContext.PopupWindow, Nothing, False)
                popup.SetView(users)
                action.DoExecute(popup)
            End Using
            Using check = TestDatabase.NewObjectSpace(app)
                ' ?. keeps a Nothing UserResponsible from throwing, so the assertion fails on the
                ' name instead.
                Assert.Equal(supporter.UserName, check.GetObjectByKey(Of Question)(second.Oid).UserResponsible?.UserName)
                Assert.Null(check.GetObjectByKey(Of Question)(first.Oid).UserResponsible)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' With a question selected in the question list, aCreateAnswer is visible on its toolbar and
    ''' opens an answer that is saved to that question.
    ''' </summary>
    <Fact>
    Public Sub SupportQuestionSelectedInTheQuestionListGetsItsAnswerFromCreateAnswer()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim question = os.CreateObject(Of Question)()
            question.Subject = NewName()
            os.CommitChanges()
            Dim list = app.CreateListView(os, "Question_ListView", True)
            ' The frame template's VisibleActions give what the toolbar offers; Single fails
            ' unless aCreateAnswer appears exactly once.
            Dim toolbar As New DevExpress.ExpressApp.Win.FrameTemplate(CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy), Show(app, list), False)
            list.SetSelection({question})
            Dim createAnswer = CType(toolbar.VisibleActions().Single(Function(a) a.Id = "aCreateAnswer"), SimpleAction)
            Dim answerView = ViewOf(createAnswer, Sub() createAnswer.DoExecute())
            CType(answerView.CurrentObject, Answer).Description = "Restart the spooler."
            Show(app, answerView).GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal("Restart the spooler.", check.FindObject(Of Answer)(CriteriaOperator.Parse("Question.Oid=?", question.Oid)).Description)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' A fixed asset card is activated and depreciated monthly, then terminated, and both the
    ''' termination and the activation are reversed.
    ''' </summary>
    <Fact>
    Public Sub FixedAssetCardActivatedDepreciatesMonthlyIsTerminatedAndTheTerminateAndActivationAreReversed()
        Dim name As String = NewName()
        ' The first of the month three months before today, so the plan's first monthly rows lie
        ' in the past whatever day the test runs.
        Dim start As Date = New Date(Today.Year, Today.Month, 1).AddMonths(-3)
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim rate = os.CreateObject(Of FixedAssetsDecrepationParameter)()
            rate.ShortName = name
            ' 12 % a year counted per month; the same rate object serves accounting and tax.
            rate.DecrepationPercent = 12
            rate.FixedAssetsPeriod = eFixedAssetsPeriod.eMonth
            Dim card = os.CreateObject(Of FixedAssetsCard)()
            card.ShortName = name
            card.Description = name
            card.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            card.FixedAssetsGroup1 = os.CreateObject(Of FixedAssetsGroup1)()
            card.FixedAssetsGroup1.NumberGenerator = os.CreateObject(Of NumberGenerator)()
            card.FixedAssetsGroup1.NumberGenerator.ShortName = name
            card.DCPAccounting = rate
            card.DCPTax = rate
            card.DateActivation = start
            ' A gross value of 1,200,000 HUF: 12 % of it is 144,000 a year, or 12,000 a month.
            card.AmountHUFBrutto = 1200000
            card.IsNew = True
            os.CommitChanges()
            Dim vc = Show(app, app.CreateDetailView(os, card)).GetController(Of FixedassetsCardVC)()
            CType(vc.Actions("aFixedAssetsCard_Activate"), SimpleAction).DoExecute()
            ' an activation row, then a month's 1/12 of 12 % of the gross value each month
            Dim plan = os.GetObjects(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard=?", card)).OrderBy(Function(r) r.RowIndex).ToList()
            Assert.Equal(eFixedAssetsCardPlanRowsType.eActivated, plan(0).FixedAssetsCardPlanRowsType)
            Assert.Equal({12000.0, 12000.0}, plan.Skip(1).Take(2).Select(Function(r) r.DecrepationHUFACC))
            Assert.Equal(1176000.0, plan(2).NettoHUFBallanceACC)

            ' Terminated ten days into the third month after the start.
            RunPopup(vc.Actions("aFixedAssetsCard_Terminate"), Sub(p) CType(p, FixedAssetsTerminatePopup).DateExecution = start.AddMonths(2).AddDays(10))
            Dim last = os.GetObjects(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard=?", card)).OrderBy(Function(r) r.RowIndex).Last()
            Assert.Equal(eFixedAssetsCardPlanRowsType.eTerminate, last.FixedAssetsCardPlanRowsType)
            Assert.Equal(1200000.0, last.BruttoHUFTerminal)
            ' The termination date is read through a new object space, so it was committed.
            Assert.Equal(start.AddMonths(2).AddDays(10), TestDatabase.NewObjectSpace(app).GetObjectByKey(Of FixedAssetsCard)(card.Oid).DateTerminal)
            ' The termination storno clears the terminal flag and removes the terminate row.
            CType(vc.Actions("aFixedAssetsCard_Terminate_Storno"), SimpleAction).DoExecute()
            Assert.False(card.IsTerminal)
            Assert.DoesNotContain(os.GetObjects(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard=?", card)), Function(r) r.FixedAssetsCardPlanRowsType = eFixedAssetsCardPlanRowsType.eTerminate)

            ' The activation storno leaves the card not activated and with no plan rows, as read
            ' from the database.
            CType(vc.Actions("aFixedAssetsCard_Activate_Storno"), SimpleAction).DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.False(check.GetObjectByKey(Of FixedAssetsCard)(card.Oid).IsActivated)
                Assert.Empty(check.GetObjects(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard.Oid=?", card.Oid)))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Late charges are counted once and created twice, with the second run replacing the first,
    ''' then created again after an earlier close date, which gives no interest.
    ''' </summary>
    <Fact>
    Public Sub AssetsHandlingCountsLateChargesToggledAndCreatesTheInterestOnceWhenCreatedAgain()
        Dim name As String = NewName()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The money rate covers 2000 to 2002, around both close dates used below.
            Dim rate = os.CreateObject(Of MoneyRate)()
            rate.ShortName = name
            rate.DateFrom = New Date(2000, 1, 1)
            rate.DateTo = New Date(2002, 12, 31)
            Dim invoice = os.CreateObject(Of InvoiceHeader)()
            invoice.DocumentNumber = name
            invoice.Customers = os.CreateObject(Of Customers)()
            invoice.Customers.Name = name
            invoice.LateChargesCountMode = os.CreateObject(Of LateChargesCountMode)()
            invoice.LateChargesCountMode.LCCountMode = eLCCountMode.eFix
            invoice.LateChargesCountMode.LCValue = 20
            invoice.TotalBruttoHUF = 100000
            ' Due on 1 January 2001 and closed on 31 January, so the invoice is 30 days late.
            invoice.DatePayment = New Date(2001, 1, 1)
            Dim handling = os.CreateObject(Of AssetsHandling)()
            handling.InvoiceHeader = invoice
            handling.IsActive = True
            handling.DateClose = New Date(2001, 1, 31)
            os.CommitChanges()
            Dim list = app.CreateListView(os, "AssetsHandling_ListView_Active", True)
            Dim window = Show(app, list)
            list.SetSelection({handling}.ToList())
            ' counting is toggled on the list's object; creating the late charges stores it with them
            For Each id In {"aCountLateCharges", "aCreateLateCharges", "aCreateLateCharges"}
                CType(window.GetController(Of AssetsPCIVC)().Actions(id), SimpleAction).DoExecute()
            Next
            ' 30 days of 20 % a year on 100000, the rows of the first run replaced by the second's
            Using check = TestDatabase.NewObjectSpace(app)
                Dim stored = check.GetObjectByKey(Of AssetsHandling)(handling.Oid)
                Assert.True(stored.CountLateCharges)
                ' 100,000 × 20 % × 30 / 365 = 1,643.8, stored as 1644.
                Assert.Equal(1644.0, stored.LateChargesBalanceHUF)
            End Using
            ' closed ten days before the due date: only the due date's row, no interest
            handling.DateClose = New Date(2000, 12, 22)
            ' The new close date is committed before Create runs again on the same selection.
            os.CommitChanges()
            CType(window.GetController(Of AssetsPCIVC)().Actions("aCreateLateCharges"), SimpleAction).DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(0.0, check.GetObjectByKey(Of AssetsHandling)(handling.Oid).LateChargesBalanceHUF)
                ' Counted over the whole invoice, so the rows of the earlier runs were not kept
                ' beside the new one.
                Assert.Equal(1, check.GetObjects(Of LateCharges)(CriteriaOperator.Parse("InvoiceHeader.Oid=?", invoice.Oid)).Count)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Removing the late charge documents of two selected groups clears the document of the group
    ''' with an invoice, even when the group without one comes first.
    ''' </summary>
    <Fact>
    Public Sub LateChargesDocumentsOfTheSelectedGroupsAreRemovedAlsoBesideAGroupWithoutInvoice()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The invoice is built with its Session constructor, and its mixed GL document is what
            ' the removal clears.
            Dim invoice As New InvoiceHeader(os.Session) With {.DocumentNumber = NewName()}
            invoice.AssetsHandling_GLMixed = os.CreateObject(Of GLMixed)()
            Dim withoutInvoice = os.CreateObject(Of PCIGroup)()
            Dim withInvoice = os.CreateObject(Of PCIGroup)()
            withInvoice.InvoiceHeader = invoice
            os.CommitChanges()
            ' the group without invoice first: the other group's document is removed all the same
            Dim window = Show(app, app.CreateListView(os, "PCIGroup_ListView_DelayedPay", True))
            CType(window.View, DevExpress.ExpressApp.ListView).SetSelection({withoutInvoice, withInvoice}.ToList())
            CType(window.GetController(Of AssetsPCIVC)().Actions("aRemoveLateChargesDocument"), SimpleAction).DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Null(check.GetObjectByKey(Of InvoiceHeader)(invoice.Oid).AssetsHandling_GLMixed)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each action flips its flag on every selected row: the first pass sets both flags, and the
    ''' second clears them again.
    ''' </summary>
    <Fact>
    Public Sub AssetsHandlingFlagsOfTheSelectedRowsAreStoredAndToggledBackOnASecondRun()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Two empty handlings, committed so that the list shows them.
            Dim rows = {os.CreateObject(Of AssetsHandling)(), os.CreateObject(Of AssetsHandling)()}
            os.CommitChanges()
            Dim list = app.CreateListView(os, "AssetsHandling_ListView_All", True)
            Dim window = Show(app, list)
            list.SetSelection(rows.ToList())
            For Each stored In {True, False}
                For Each id In {"aCountLateCharges", "aNoAssetsHandling"}
                    CType(window.GetController(Of AssetsPCIVC)().Actions(id), SimpleAction).DoExecute()
                Next
                Using check = TestDatabase.NewObjectSpace(app)
                    ' Both flags of both rows must equal the value expected for the current pass.
                    Assert.All(rows.Select(Function(r) check.GetObjectByKey(Of AssetsHandling)(r.Oid)), Sub(r) Assert.Equal({stored, stored}, {r.CountLateCharges, r.NoAssetsHandling}))
                End Using
            Next
        End Using
    End Sub
End Class
