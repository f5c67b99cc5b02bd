' Runs CRM and contract jobs through the program's controllers on views shown by the application,
' then reads the results back through a fresh object space. Popup actions go through RunPopup: it
' builds the popup's view, lets the test fill the view's current object, and runs Execute on a
' popup window as the OK button would. The Outlook tests work on the default contacts folder of
' the MAPI namespace through Office interop and compare its items with Contacts rows by last name.
' Tests that check a refusal count TestDatabase.Dialogs.Messages before the action and search only
' the messages added after it. NewName gives each run a unique last name or short name.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Job chains of CRM and contracts run through the program's own controllers on views of a
''' window: contacts synced to and from Outlook (the stand-in's store), a customer meeting printed,
''' contract rows invoiced through the receivables list.
''' </summary>
Public Class CrmChainTests
    ''' <summary>
    ''' An "M" followed by ten hex digits of a new Guid, for example "M" then "3f2a9c01be".
    ''' </summary>
    Private Shared Function NewName() As String
        Return "M" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>Runs a popup action as its OK button does: its view is filled, then Execute runs.</summary>
    Private Shared Sub RunPopup(ByVal action As PopupWindowShowAction, ByVal fill As Action(Of Object))
        ' Builds the popup's view the way the action would for its window, so the current object
        ' is the one its Execute handlers read.
        Dim params = action.GetPopupWindowParams()
        ' The caller fills the current object before the view is placed in a popup window, in the
        ' same way a user types before pressing OK.
        fill(params.View.CurrentObject)
        Using popup = action.Application.CreateWindow(TemplateContext.PopupWindow, Nothing, False)
            popup.SetView(params.View)
            ' DoExecute with the popup window runs the action's Execute handlers. The Using block
            ' then disposes the popup window.
            action.DoExecute(popup)
        End Using
    End Sub

    ''' <summary>The Outlook contact folder as the sync dialog's lookup offers it.</summary>
    Private Shared Function ContactsFolder(ByVal sync As Contacts_SysncOutlook) As Contacts_OutlookFolderContact
        ' Reads the non-public instance property that feeds the dialog's folder lookup, so the
        ' test picks the same folder objects the dialog itself offers.
        Dim offered = GetType(Contacts_SysncOutlook).GetProperty("Contacts_OutlookFolderContactCollection", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(sync)
        ' First throws if no offered folder is named "Contacts", which fails the test before any
        ' sync runs.
        Return CType(offered, IEnumerable).Cast(Of Contacts_OutlookFolderContact)().First(Function(f) f.FolderName = "Contacts")
    End Function

    <Fact>
    Public Sub ContactsAreCopiedToOutlookAndTakeBackWhatWasChangedOrAddedThere()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim synced = os.CreateObject(Of Contacts)()
            synced.FirstName = "Anna"
            synced.LastName = name
            synced.Email = name & "@example.test"
            ' Only the first contact is marked for Outlook sync; the second has the same last name
            ' but is not marked, and must not be copied.
            synced.IsOutlookSync = True
            Dim local = os.CreateObject(Of Contacts)()
            local.FirstName = "Béla"
            local.LastName = name
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(Contacts), True)
            Dim vc = Show(app, list).GetController(Of AlroNix.Module.Win.ContactsVC)()
            ' Both contacts are selected, so it is the sync flag, not the selection, that decides
            ' what is copied.
            list.SetSelection({synced, local}.ToList())
            RunPopup(vc.Actions("aContacts_SysncToOutlook"),
                Sub(p)
                    Dim sync = CType(p, Contacts_SysncOutlook)
                    ' The direction is from the program to Outlook.
                    sync.SyscType = eSyscType.SPZtoOutlook
                    sync.Contacts_OutlookFolderContact = ContactsFolder(sync)
                End Sub)
            ' only the contact marked for Outlook is copied, stamped with its key
            Dim folder = New Outlook.Application().GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
            Dim copied = folder.Items.Cast(Of Outlook.ContactItem)().Where(Function(c) c.LastName = name).ToList()
            ' Exactly one Outlook item may carry the run's last name, and its User1 must hold the
            ' Oid of the synced contact as a string.
            Assert.Equal({synced.Oid.ToString()}, copied.Select(Function(c) c.User1))
            Assert.Equal(name & "@example.test", copied(0).Email1Address)
            ' in Outlook the copy gets a job title, and a new contact is added
            copied(0).JobTitle = "buyer"
            copied(0).Save()
            Dim added = CType(folder.Items.Add(Outlook.OlItemType.olContactItem), Outlook.ContactItem)
            added.FirstName = "Cecil"
            added.LastName = name
            added.MobileTelephoneNumber = "+36 30 123 4567"
            added.Save()
            ' Syncs back in the other direction, with the Outlook data chosen as the one that
            ' overwrites.
            RunPopup(vc.Actions("aContacts_SysncFromOutlook"),
                Sub(p)
                    Dim sync = CType(p, Contacts_SysncOutlook)
                    sync.OverWriteDataType = eOverWriteDataType.OverWriteOutlookData
                    sync.Contacts_OutlookFolderContact = ContactsFolder(sync)
                End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                ' Keys the contacts with the run's last name by first name, so each of the three
                ' can be checked separately.
                Dim back = check.GetObjects(Of Contacts)(CriteriaOperator.Parse("LastName=?", name)).ToDictionary(Function(c) c.FirstName)
                ' The job title set in Outlook must come back into Position of the synced contact.
                Assert.Equal("buyer", back("Anna").Position)
                ' The unsynced contact must stay untouched.
                Assert.Null(back("Béla").Position)
                Assert.Equal("+36 30 123 4567", back("Cecil").MobileTelephoneNumber)
                ' The contact added in Outlook must be created in the program, marked for sync,
                ' and its Oid written back into User1 of the Outlook item.
                Assert.True(back("Cecil").IsOutlookSync)
                Assert.Equal(back("Cecil").Oid.ToString(), added.User1)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AContactWhoseAddressHasNoCountryIsCopiedToOutlook()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim contact = os.CreateObject(Of Contacts)()
            contact.LastName = name
            contact.IsOutlookSync = True
            ' The address has a city but no country, which is the case this test covers.
            contact.Address1 = New DevExpress.Persistent.BaseImpl.Address(os.Session) With {.City = "Szeged"} ' no country
            os.CommitChanges()
            Dim detail = app.CreateDetailView(os, contact, True)
            ' Runs the sync from the contact's detail view rather than from a list, so the shown
            ' contact is the one copied.
            RunPopup(Show(app, detail).GetController(Of AlroNix.Module.Win.ContactsVC)().Actions("aContacts_SysncToOutlook"),
                Sub(p)
                    Dim copy = CType(p, Contacts_SysncOutlook)
                    copy.Contacts_OutlookFolderContact = ContactsFolder(copy)
                    copy.SyscType = eSyscType.SPZtoOutlook
                End Sub)
            Dim items = New Outlook.Application().GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts).Items
            ' Single requires exactly one Outlook item with the run's last name, and its business
            ' address city must be the contact's city.
            Assert.Equal("Szeged", items.Cast(Of Outlook.ContactItem)().Single(Function(c) c.LastName = name).BusinessAddressCity)
        End Using
    End Sub

    <Fact>
    Public Sub AnOutlookContactOfNoContactIsDeletedWhenTheProgramsDataWins()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim list = app.CreateListView(os, GetType(Contacts), True)
            Dim vc = Show(app, list).GetController(Of AlroNix.Module.Win.ContactsVC)()
            Dim folder = New Outlook.Application().GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
            ' An Outlook contact whose User1 holds a new Guid, which no Contacts row has as its
            ' Oid.
            Dim stray = CType(folder.Items.Add(Outlook.OlItemType.olContactItem), Outlook.ContactItem)
            stray.LastName = name
            stray.User1 = Guid.NewGuid().ToString()
            stray.Save()
            RunPopup(vc.Actions("aContacts_SysncFromOutlook"),
                Sub(p)
                    Dim sync = CType(p, Contacts_SysncOutlook)
                    ' The program's data is chosen to win, so an Outlook item that belongs to no
                    ' contact must be removed.
                    sync.OverWriteDataType = eOverWriteDataType.OverWriteAlroNixData
                    sync.Contacts_OutlookFolderContact = ContactsFolder(sync)
                End Sub)
            ' The item must be gone from the folder, and no contact may be created from it.
            Assert.DoesNotContain(stray, folder.Items.Cast(Of Object)())
            Assert.Null(os.FindObject(Of Contacts)(CriteriaOperator.Parse("LastName=?", name)))
        End Using
    End Sub
    <Fact>
    Public Sub CustomerMeetingIsPrintedWithItsTypesReportAndATypelessOneIsRefused()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim customer = os.CreateObject(Of Customers)()
            customer.Name = name
            Dim type = os.CreateObject(Of CustomersMeetingType)()
            type.ShortName = name
            ' The report's DataTypeName is CustomersMeeting, so the meeting type's report is made
            ' for meetings.
            type.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = name, .DataTypeName = GetType(CustomersMeeting).FullName}
            Dim typed = os.CreateObject(Of CustomersMeeting)()
            typed.Customers = customer
            typed.ShortName = "typed"
            ' Only the "typed" meeting has a meeting type; the "typeless" one is left without one.
            typed.CustomersMeetingState = type
            Dim typeless = os.CreateObject(Of CustomersMeeting)()
            typeless.Customers = customer
            typeless.ShortName = "typeless"
            os.CommitChanges()
            Dim window = Show(app, app.CreateDetailView(os, "CustomersMeeting_DetailView", True, typed))
            Dim previewed = Previews(window)
            Dim print = CType(window.GetController(Of CustomersMeeting_VC)().Actions("aCustomersMeeting_Print"), SimpleAction)
            ' Printing the typed meeting must preview once, with the meeting's Oid in what is
            ' previewed.
            print.DoExecute()
            Assert.Contains(typed.Oid.ToString(), previewed.Single())
            ' Records how many messages exist before the typeless print, so the check below looks
            ' only at messages added after it.
            Dim messages = TestDatabase.Dialogs.Messages.Count
            ' Reuses the same window, so the earlier preview stays in previewed and the count must
            ' stay at one.
            window.SetView(app.CreateDetailView(os, "CustomersMeeting_DetailView", True, typeless))
            CType(window.GetController(Of CustomersMeeting_VC)().Actions("aCustomersMeeting_Print"), SimpleAction).DoExecute()
            Assert.Single(previewed)
            Threading.Thread.Sleep(1000)
            ' The refusal must produce a message containing this text among the messages recorded
            ' after the count.
            Assert.Contains("egyeztetés típusa", String.Join("|", TestDatabase.Dialogs.Messages.Skip(messages)))
        End Using
    End Sub

    <Fact>
    Public Sub ContractRowsOfTwoCustomersBecomeAnInvoiceEachInTheReceivablesList()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim template = os.CreateObject(Of ContractTemplate)()
            ' The template's invoice type carries a number generator, which gives each created
            ' invoice its own document number.
            template.InvoiceType = os.CreateObject(Of InvoiceType)()
            template.InvoiceType.NumberGenerator = os.CreateObject(Of NumberGenerator)()
            template.InvoiceType.NumberGenerator.ShortName = name
            Dim payment = os.CreateObject(Of PaymentOption)()
            payment.ShortName = name
            payment.PayDay = 8
            Dim vat = os.CreateObject(Of VAT)()
            vat.ShortName = name
            vat.KeyValue = 0.27
            Dim own = os.CreateObject(Of CustomersFrom)()
            own.Name = name
            Dim bank = os.CreateObject(Of BankInformation)()
            ' Keyed by row short name, the customer name followed by the price, for example
            ' "Alfa1000".
            Dim rows As New Dictionary(Of String, ContractRows)
            For Each c In {"Alfa", "Beta"}
                Dim contract = os.CreateObject(Of Contracts)()
                contract.ShortName = name
                contract.ContractTemplate = template
                contract.CustomersFrom = own
                contract.Customers = os.CreateObject(Of Customers)()
                contract.Customers.Name = c & name
                contract.CurrencyName_Invoice = contract.CurrencyName
                contract.BankInformation = bank
                ' Every row has quantity 2. Alfa has rows at 1000 and 500, so 2 x 1000 + 2 x 500 =
                ' 3000; Beta has one row at 300, so 2 x 300 = 600.
                For Each price In If(c = "Alfa", {1000.0, 500.0}, {300.0})
                    Dim r = os.CreateObject(Of ContractRows)()
                    r.Contracts = contract
                    r.ShortName = c & price
                    r.QTT = 2
                    r.NettoPriceHUF = price
                    r.VAT = vat
                    r.PaymentOption = payment
                    r.CurrencyName = contract.CurrencyName
                    r.DateExecution = Today
                    rows.Add(r.ShortName, r)
                Next
            Next
            ' a row of a contract invoiced in another currency is not invoiced together with them
            Dim otherRow = os.CreateObject(Of ContractRows)()
            otherRow.Contracts = os.CreateObject(Of Contracts)()
            otherRow.Contracts.CurrencyName_Invoice = os.CreateObject(Of CurrencyName)()
            os.CommitChanges()
            ' Counts invoice rows with no invoice header through a fresh object space on each
            ' call, so the counts before and after cover committed rows only.
            Dim headless = Function() TestDatabase.NewObjectSpace(app).GetObjects(Of InvoiceRows)(CriteriaOperator.Parse("IsNull(InvoiceHeader)")).Count
            Dim headlessBefore = headless()
            Dim list = app.CreateListView(os, "ContractRows_ListView_Invoice_Not_MileStone", True)
            Dim window = Show(app, list)
            Dim invoice = CType(window.GetController(Of ContractReceivablesVC)().Actions("aCreateInvoicefromContractRowsReceivables"), PopupWindowShowAction)
            ' Mixing in the row with the other invoice currency must leave the action disabled.
            list.SetSelection({rows("Alfa1000"), otherRow, rows("Beta300")}.ToList())
            Assert.False(invoice.Enabled)
            ' Three rows of two customers in one currency: the action must be enabled.
            list.SetSelection({rows("Alfa1000"), rows("Beta300"), rows("Alfa500")}.ToList())
            Assert.True(invoice.Enabled)
            ' The run's name is used as the invoice description, which is how the created invoices
            ' are found below.
            RunPopup(invoice, Sub(p) CType(p, ContractsRowsToInvoice).Description = name)
            ' Creating the invoices must not leave any invoice row without a header.
            Assert.Equal(headlessBefore, headless())
            Using check = TestDatabase.NewObjectSpace(app)
                ' Ordered by customer name, so the Alfa invoice comes first and the Beta invoice
                ' second.
                Dim invoices = check.GetObjects(Of InvoiceHeader)(CriteriaOperator.Parse("Description=?", name)).OrderBy(Function(i) i.Customers.Name).ToList()
                Assert.Equal({"Alfa" & name, "Beta" & name}, invoices.Select(Function(i) i.Customers.Name))
                ' One invoice per customer, with net totals of 3000 and 600 from the worked sums
                ' above.
                Assert.Equal({3000.0, 600.0}, invoices.Select(Function(i) i.TotalNettoHUF))
                Assert.All(invoices, Sub(i) Assert.False(i.IsProforma))
                Assert.NotEqual(invoices(0).DocumentNumber, invoices(1).DocumentNumber)
                ' Both Alfa rows share Alfa's invoice, so the second Alfa row also leads to the
                ' first invoice.
                Assert.Equal(invoices(0).Oid, check.GetObjectByKey(Of ContractRows)(rows("Alfa500").Oid).InvoiceRows.InvoiceHeader.Oid)
            End Using
        End Using
    End Sub
    <Fact>
    Public Sub ASaleTakenBackFromAProductContractLogsTheQuantityTakenBack()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim units = os.CreateObject(Of Units)()
            Dim vat = os.CreateObject(Of VAT)()
            Dim bought = os.CreateObject(Of ContractProductHeader)()
            bought.ContractTemplate = os.CreateObject(Of ContractTemplate)()
            bought.ContractTemplate.PartnerType = ePartnerType.ePayabels
            ' The purchase is a payables products contract; its row of 10 is the stock that the
            ' sale draws from.
            bought.ContractTemplate.IsProducts = True
            Dim purchase = os.CreateObject(Of ContractProductRows)()
            purchase.ContractProductHeader = bought
            purchase.Contracts = bought
            purchase.Products = os.CreateObject(Of Products)()
            purchase.ShortName = name
            purchase.Units = units
            purchase.VAT = vat
            purchase.QTT = 10
            Dim sale = os.CreateObject(Of ContractProductHeader)()
            sale.ContractTemplate = os.CreateObject(Of ContractTemplate)()
            ' The sale's template is a products template without a partner type, and the sale is
            ' shown through the receivables view.
            sale.ContractTemplate.IsProducts = True
            sale.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            sale.Customers = os.CreateObject(Of Customers)()
            sale.ShortName = name
            os.CommitChanges()
            ' the user sells 4 of the purchased row, then deletes that link of the sold row
            sale.row_ContractProductRows = purchase
            ' The row_ fields are the form's row entry: take 4 of the purchase row in units and
            ' VAT, with a payment option.
            sale.row_QTT = 4
            sale.row_Units = units
            sale.row_VAT = vat
            sale.row_PaymentOption = os.CreateObject(Of PaymentOption)()
            Dim window = Show(app, app.CreateDetailView(os, "ContractProductHeader_DetailView_Receivables", True, sale))
            ' Builds the view's controls, which the row entry action works on.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(window.View, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            ' Moves the entry into the sale's rows, taking 4 of the purchase.
            Run(Of ContractProduct_VC)(window, window.View, "aTotable_ConProd_Receivables")
            Dim rows = CType(CType(window.View, DetailView).FindItem("ContractProductRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            ' Selects the sale's new row, whose links the delete popup lists.
            rows.SetSelection({os.FindObject(Of ContractProductRows)(CriteriaOperator.Parse("ContractProductHeader.Oid=?", sale.Oid))}.ToList())
            Dim delete = CType(window.GetController(Of ContractProduct_VC)().Actions("aTotableD_ConProd_Receivables"), PopupWindowShowAction)
            Dim links = CType(delete.GetPopupWindowParams().View, DevExpress.ExpressApp.ListView)
            ' Selects every link the popup offers, so the whole quantity is taken back.
            links.SetSelection(links.CollectionSource.List.Cast(Of Object)().ToList())
            Using popup = app.CreateWindow(TemplateContext.PopupWindow, Nothing, False)
                popup.SetView(links)
                delete.DoExecute(popup)
            End Using
            Using check = TestDatabase.NewObjectSpace(app)
                ' The purchase row's outgoing quantity must be back at 0.
                Assert.Equal(0.0, check.GetObjectByKey(Of ContractProductRows)(purchase.Oid).QTT_Out)
                Dim logged = check.GetObjects(Of ContractProductRowsEvent)(CriteriaOperator.Parse("ContractProductRowsIn.Oid=?", purchase.Oid))
                ' The event log must hold both moves: 4 taken out and -4 taken back.
                Assert.Equal({-4.0, 4.0}, logged.Select(Function(ev) ev.QTT_Out).OrderBy(Function(q) q))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CreateContractsOffersTheCrmTemplatesOfTheOpportunitysOwnCompany()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim own = os.CreateObject(Of CustomersFrom)()
            own.Name = name
            Dim other = os.CreateObject(Of CustomersFrom)()
            other.Name = name & "x"
            Dim templates As New List(Of ContractTemplate)
            ' Three templates: a CRM template of the opportunity's company, a non-CRM template of
            ' the same company, and a CRM template of another company.
            For Each t In {Tuple.Create(own, True), Tuple.Create(own, False), Tuple.Create(other, True)}
                Dim template = os.CreateObject(Of ContractTemplate)()
                template.CustomersFrom = t.Item1
                template.IsCRM = t.Item2
                templates.Add(template)
            Next
            Dim opportunity = os.CreateObject(Of CRM_Opportunities)()
            opportunity.CustomersFrom = own
            os.CommitChanges()
            Dim member = DevExpress.ExpressApp.XafTypesInfo.Instance.FindTypeInfo(GetType(CRM_Opportunities)).FindMember("Contracts")
            ' A nested list of the opportunity's Contracts collection, built through a
            ' PropertyCollectionSource with the opportunity as master.
            Dim contracts = app.CreateListView("CRM_Opportunities_Contracts_ListView", New PropertyCollectionSource(os, GetType(CRM_Opportunities), opportunity, member), False)
            Dim create = CType(Show(app, contracts).GetController(Of CRM_OpportunitiesVC)().Actions("aCRM_O_CreateContracts"), PopupWindowShowAction)
            Dim popup = CType(create.GetPopupWindowParams().View, DetailView)
            Dim lookup = CType(popup.FindItem("ContractTemplate"), DevExpress.ExpressApp.Win.Editors.LookupPropertyEditor)
            ' The lookup must offer only the first template, the CRM template of the opportunity's
            ' own company.
            Assert.Equal({templates(0).Oid}, lookup.LookupObjects().Cast(Of ContractTemplate)().Select(Function(t) t.Oid))
        End Using
    End Sub

    ''' <summary>
    ''' A received mail dropped on an opportunity of the Outlook list (the drop the grid hands to the
    ''' controller's handler: the mail rows in the drag's data, the point on the opportunity's row)
    ''' becomes an e-mail activity of the opportunity and its lead, and is marked qualified.
    ''' </summary>
    <Fact>
    Public Sub AMailDroppedOnAnOpportunityBecomesItsActivity()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim lead = os.CreateObject(Of CRM_Leads)()
            lead.LastName = name
            Dim opportunity = os.CreateObject(Of CRM_Opportunities)()
            opportunity.ShortName = name
            opportunity.CRM_Leads = lead
            Dim mail = os.CreateObject(Of AlroNix.Module.Win.OutlookEMailIn)()
            mail.EmailSubject = name
            os.CommitChanges()
            Dim list = app.CreateListView(os, "CRM_Opportunities_ListView_CRM_Outlook", True)
            ' A criterion on the opportunity's Oid leaves it as the only row, so the first row is
            ' the one dropped on.
            list.CollectionSource.Criteria("test") = CriteriaOperator.Parse("Oid=?", opportunity.Oid)
            Dim window = Show(app, list)
            TestDatabase.OnFirstRow(app, list,
                Sub(table, onRow)
                    ' The drag's data holds the mail rows as an ArrayList, here just the one mail.
                    Dim data As New System.Windows.Forms.DataObject(New ArrayList From {mail})
                    ' The drop handler is non-public, so it is found by reflection and invoked as
                    ' the grid would invoke it.
                    Dim drop = GetType(AlroNix.Module.Win.DragAndDropCRMOutlookCRM_VC).GetMethod("_ToDragGridControlCRM_Opportunities_DragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    ' The sender is the table's parent control; the drop carries the data at the
                    ' first row's point, with Copy as both the allowed and the chosen effect.
                    drop.Invoke(window.GetController(Of AlroNix.Module.Win.DragAndDropCRMOutlookCRM_VC)(), {table.Parent, New System.Windows.Forms.DragEventArgs(data, 0, onRow.X, onRow.Y, System.Windows.Forms.DragDropEffects.Copy, System.Windows.Forms.DragDropEffects.Copy)})
                End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                ' The activity is found by the mail's Oid stored as a string.
                Dim activity = check.FindObject(Of CRM_Leads_Activity)(CriteriaOperator.Parse("Email_Oid=?", mail.Oid.ToString()))
                Assert.Equal(opportunity.Oid, activity.CRM_Opportunities.Oid)
                Assert.Equal(lead.Oid, activity.CRM_Leads.Oid)
                ' The dropped mail must be marked qualified.
                Assert.True(check.GetObjectByKey(Of AlroNix.Module.Win.OutlookEMailIn)(mail.Oid).Qualified)
            End Using
        End Using
    End Sub

    ''' <summary>A stored opportunity's form shown in its window; the form's Services list.</summary>
    Private Shared Function ShowOpportunity(ByVal app As XafApplication, ByVal os As IObjectSpace, ByRef services As DevExpress.ExpressApp.Editors.ListPropertyEditor) As Window
        ' Creates and commits a new opportunity, then shows its detail view. The Services list
        ' editor is handed back through the ByRef parameter.
        Dim opportunity = os.CreateObject(Of CRM_Opportunities)()
        opportunity.ShortName = NewName()
        os.CommitChanges()
        Dim window = Show(app, app.CreateDetailView(os, "CRM_Opportunities_DetailView", True, opportunity))
        services = CType(CType(window.View, DetailView).FindItem("CRM_Opportunities_Services"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
        Return window
    End Function

    <Fact>
    Public Sub AServiceRowClosedWithoutOKIsNotStoredWithTheOpportunity()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim services As DevExpress.ExpressApp.Editors.ListPropertyEditor = Nothing
            Dim window = ShowOpportunity(app, os, services)
            Dim opportunity = CType(window.View.CurrentObject, CRM_Opportunities)
            ' Builds the view's controls, so that New opens its row window the way it does on
            ' screen.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(window.View, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim newRow = services.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().NewObjectAction
            TestDatabase.Dialogs.Messages.Clear() ' the row's window that New opens is closed without OK
            ' Runs New with its first item. The row window it opens is closed without OK.
            newRow.DoExecute(newRow.Items(0))
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()

            ' After saving the opportunity, the Services list must be empty, and no service row
            ' may exist in the database.
            Assert.Empty(services.ListView.CollectionSource.List)
            Assert.Empty(TestDatabase.NewObjectSpace(app).GetObjects(Of CRM_Opportunities_Services)(CriteriaOperator.Parse("CRM_Opportunities.Oid=?", opportunity.Oid)))
        End Using
    End Sub

    <Fact>
    Public Sub AServiceRowOfACancelledOpportunityIsNoLongerListed()
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim services As DevExpress.ExpressApp.Editors.ListPropertyEditor = Nothing
            Dim window = ShowOpportunity(app, os, services)
            ' Keeps the collection source so it can still be checked after the cancel.
            Dim rows = services.ListView.CollectionSource
            services.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().[New](GetType(CRM_Opportunities_Services), Nothing) ' the row New adds, kept as by OK
            ' Cancelling the opportunity's changes must also drop the service row that New added.
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().CancelAction.DoExecute()

            Assert.Empty(rows.List)
        End Using
    End Sub

    ''' <summary>
    ''' On an opportunity's form the user's open CRM registry task of its company (not another person's) is
    ''' linked to it from the tasks to link (Set Registry) and shows in its linked tasks, whence Unset
    ''' Registry takes it off again (CRM_OpportunitiesVC).
    ''' </summary>
    <Fact>
    Public Sub AnOpportunitysFormLinksTheUsersRegistryTaskOfItsCompanyAndUnlinksIt()
        Using app = TestDatabase.LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim own = os.CreateObject(Of CustomersFrom)()
            own.Name = NewName()
            Dim type = os.CreateObject(Of RegistryType)()
            type.RegistryMainType = eRegistryMainType.eCRM
            Dim tasks As New List(Of RegistryTasks)
            ' One task's HR person has the user found by that user name; the other task's HR
            ' person has no user. The registry of each task is a CRM registry of the same company.
            For Each user In {os.FindObject(Of DevExpress.Persistent.BaseImpl.User)(CriteriaOperator.Parse("UserName='SysAdmin'")), Nothing}
                Dim task = os.CreateObject(Of RegistryTasks)()
                task.RegistryHeader = os.CreateObject(Of RegistryHeader)()
                task.RegistryHeader.RegistryNumber = NewName()
                task.RegistryHeader.RegistryType = type
                task.RegistryHeader.CustomersFrom = own
                task.HRPerson = os.CreateObject(Of HRPerson)()
                task.HRPerson.User = user
                tasks.Add(task)
            Next
            Dim opportunity = os.CreateObject(Of CRM_Opportunities)()
            opportunity.CustomersFrom = own
            os.CommitChanges()
            Dim form = app.CreateDetailView(os, "CRM_Opportunities_DetailView", True, opportunity)
            Show(app, form)
            Dim toLink = CType(form.FindItem("RegistryTask"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            Dim linked = CType(form.FindItem("RegistryTask_Set"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            ' Only the task of the found user may be offered for linking, and nothing may be
            ' linked yet.
            Assert.Equal({tasks(0)}, toLink.ListView.CollectionSource.List.Cast(Of RegistryTasks)())
            Assert.Empty(linked.ListView.CollectionSource.List)
            toLink.ListView.SetSelection({tasks(0)}.ToList())
            CType(toLink.Frame.GetController(Of CRM_OpportunitiesVC)().Actions("aCRM_O_Set_Registry"), SimpleAction).DoExecute()
            ' Reloads the linked list, so it shows the task that Set Registry just linked.
            linked.ListView.CollectionSource.Reload()
            Assert.Equal({tasks(0)}, linked.ListView.CollectionSource.List.Cast(Of RegistryTasks)())
            linked.ListView.SetSelection({tasks(0)}.ToList())
            ' Unsetting must clear the opportunity from the task's registry header, as read back
            ' through a new object space.
            CType(linked.Frame.GetController(Of CRM_OpportunitiesVC)().Actions("aCRM_O_UnSet_Registry"), SimpleAction).DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Null(check.GetObjectByKey(Of RegistryHeader)(tasks(0).RegistryHeader.Oid).CRM_Opportunities)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Received mails of the inbox list put to a CRM lead through its popup (OutlookEmailVC): a run that
    ''' stops with its message (the estate target without an estate lead) leaves nothing behind, and the
    ''' next run takes the mail selected then.
    ''' </summary>
    <Fact>
    Public Sub AMailPutToALeadAfterAStoppedRunIsTheOneSelected()
        Using app = TestDatabase.LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The current user, given an e-mail address that both mails below use as their
            ' receiver.
            Dim user = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(SecuritySystem.CurrentUser))
            user.Email = "admin@alronix.test"
            Dim lead = os.CreateObject(Of CRM_Leads)()
            lead.LastName = NewName()
            Dim mails = {"anna", "bela"}.Select(Function(sender)
                                                     Dim mail = os.CreateObject(Of AlroNix.Module.Win.OutlookEMailIn)()
                                                     mail.SenderEmailAddress = sender & "@example.org"
                                                     mail.ReceiverEmailAdress = user.Email
                                                     Return mail
                                                 End Function).ToArray()
            os.CommitChanges()
            Dim list = app.CreateListView(os, "OutlookEMailIn_ListView", True)
            Dim window = Show(app, list)
            Dim messages = TestDatabase.Dialogs.Messages.Count
            ' The first pass uses the estate target, which is expected to stop with its message;
            ' the second pass uses the plain CRM target.
            For Each target In {AlroNix.Module.Win.eEmailTo.eCRMEstate, AlroNix.Module.Win.eEmailTo.eCRM}
                ' The estate pass selects the first mail and the CRM pass the second, so the
                ' checks below can tell which mail each run took.
                list.SetSelection({mails(If(target = AlroNix.Module.Win.eEmailTo.eCRM, 1, 0))})
                AcceptPopup(Of AlroNix.Module.Win.OutlookEmailVC)(app, window, "aEmailIn_To_CRMLeads",
                    Sub(v)
                        CType(v.CurrentObject, AlroNix.Module.Win.OutlookEmailIn_To_CRMLeads).EmailTo = target
                        CType(v.CurrentObject, AlroNix.Module.Win.OutlookEmailIn_To_CRMLeads).CRM_Leads = v.ObjectSpace.GetObject(lead)
                    End Sub)
            Next
            ' The stopped run's message must contain this text among the messages recorded after
            ' the count.
            Assert.Contains("ingatlan", String.Join("|", TestDatabase.Dialogs.Messages.Skip(messages)))
            Using check = TestDatabase.NewObjectSpace(app)
                ' The CRM run must have created an activity of the lead for the second mail.
                Assert.Equal(lead.Oid, check.FindObject(Of CRM_Leads_Activity)(CriteriaOperator.Parse("Email_Oid=?", mails(1).Oid.ToString())).CRM_Leads.Oid)
                ' The stopped run must leave the first mail not qualified.
                Assert.False(check.GetObjectByKey(Of AlroNix.Module.Win.OutlookEMailIn)(mails(0).Oid).Qualified)
            End Using
        End Using
    End Sub
End Class
