' Runs chains of work through the module's view controllers, end to end. Each test builds a fresh
' application and object space from TestDatabase and commits seed data under a unique name. It
' then opens a view in a window, fires an action, and reads the results back, often through a
' second object space so that only stored data counts. NewSheet, Nested and AddParcels build an
' APC sheet, its nested lists and two parcels, and several sheet tests share them. MessagesOf
' gathers the dialogs that one step raises. Seed data is committed before views are built, and
' os.Refresh follows actions so that objects the test already holds reload what the actions
' stored.
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module

''' <summary>
''' Job chains of CRM and contracts run through the program's own controllers on views of a
''' window: operations rated for customers, an APC sheet's parcels made into its product row and
''' a review sheet that is printed (a parcel taken out shows at once on the sheet's form), a status
''' the sheet is not ready for refused.
''' </summary>
Public Class CrmSheetChainTests
    ''' <summary>
    ''' Each call gives "S" plus the first 10 hex digits of a new GUID, 11 characters in all. These
    ''' are used as names, product numbers and report names, so queries by name match only this
    ''' test's records in a shared database.
    ''' </summary>
    Private Shared Function NewName() As String
        Return "S" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    Private Shared Function Qualifications(ByVal app As DevExpress.ExpressApp.XafApplication, ByVal customer As Customers) As List(Of CustomersQualification)
        ' A fresh object space sees only committed qualifications. Ordering by operation short
        ' name puts "A"+name before "B"+name, so the asserted arrays line up with ops(0) and
        ' ops(1).
        Using check = TestDatabase.NewObjectSpace(app)
            Return check.GetObjects(Of CustomersQualification)(CriteriaOperator.Parse("Customers.Oid=?", customer.Oid)).OrderBy(Function(q) q.Operations.ShortName).ToList()
        End Using
    End Function

    ''' <summary>The texts of the message boxes the step shows.</summary>
    Private Shared Function MessagesOf(ByVal stepTaken As Action) As String
        ' The count is taken first so that only messages added by the step are returned and
        ' earlier ones are skipped.
        Dim before = TestDatabase.Dialogs.Messages.Count
        stepTaken()
        Threading.Thread.Sleep(1000)
        ' Joined with "|" so one Assert.Contains can find a text among several messages.
        Return String.Join("|", TestDatabase.Dialogs.Messages.Skip(before))
    End Function

    ''' <summary>
    ''' The first popup, with no customer, must be refused. The second rates both selected
    ''' operations for the customer. The third, run from the customer list, sets only ops(0)'s
    ''' speed. Quality 4 was entered without a change flag of its own, and the last assertion
    ''' expects 0 on every record.
    ''' </summary>
    <Fact>
    Public Sub OperationsAreRatedForACustomerAndAnOperationAgainForTheSelectedCustomer()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim customer = os.CreateObject(Of Customers)()
            customer.Name = name
            ' Two operations named "A"+name and "B"+name, stored together with the customer by the
            ' next commit.
            Dim ops = {"A", "B"}.Select(Function(n) New Operations(os.Session) With {.ShortName = n & name}).ToList()
            os.CommitChanges()
            Dim list = app.CreateListView(os, "Operations_ListView", True)
            Dim window = Show(app, list)
            ' Both operations are selected, and the expected result is one qualification per
            ' selected operation.
            list.SetSelection(ops)
            ' no customer chosen: refused, nothing rated
            Assert.Contains("Nincs kiválasztva minősítendő ügyfél", MessagesOf(Sub() TestDatabase.AcceptPopup(Of Operation_VC)(app, window, "aCustomersQualitificationFromOperation", Sub(v) CType(v.CurrentObject, CustomersQualificationPopUp).Change_Price = True)))
            Assert.Empty(Qualifications(app, customer))
            TestDatabase.AcceptPopup(Of Operation_VC)(app, window, "aCustomersQualitificationFromOperation",
                Sub(v)
                    Dim p = CType(v.CurrentObject, CustomersQualificationPopUp)
                    ' GetObject brings the customer into the popup's object space; XPO does not
                    ' allow an object of another session to be assigned to a reference.
                    p.Customers = v.ObjectSpace.GetObject(customer)
                    p.Change_Price = True
                    p.Price = 5
                    p.Quality = 4
                End Sub)
            ' Two records, each priced 5: one for each selected operation.
            Assert.Equal({5L, 5L}, Qualifications(app, customer).Select(Function(q) q.Price))
            ' from the customers list one operation's speed is set on the same record
            Dim customerList = app.CreateListView(os, "Customers_ListView_Qualification", True)
            ' The selection is set before the view goes into the window; the popup itself names
            ' only the operation.
            customerList.SetSelection({customer}.ToList())
            window.SetView(customerList)
            TestDatabase.AcceptPopup(Of Operation_VC)(app, window, "aCustomersQualitificationFromCustomers",
                Sub(v)
                    Dim p = CType(v.CurrentObject, CustomersQualificationPopUp)
                    p.Operations = v.ObjectSpace.GetObject(ops(0))
                    p.Change_Speed = True
                    p.Speed = 3
                End Sub)
            Dim rated = Qualifications(app, customer)
            ' Speed {3, 0}: only ops(0), which sorts first, got a speed. Prices stay 5 because the
            ' price flag was not set this time.
            Assert.Equal({3L, 0L}, rated.Select(Function(q) q.Speed))
            Assert.Equal({5L, 5L}, rated.Select(Function(q) q.Price))
            Assert.All(rated, Sub(q) Assert.Equal(0L, q.Quality))
        End Using
    End Sub

    ''' <summary>A sheet of its own parameters (number generator, review sheet report) and a funded product.</summary>
    Private Shared Function NewSheet(ByVal os As XPObjectSpace, ByVal name As String) As APCSheetHeader
        ' The sheet gets its own parameters, a number generator from TestDatabase, and a review
        ' report whose DataTypeName ties it to APCSheetByTerritorial. The funding's product number
        ' equals name, which is how AddParcels and the tests find it.
        Dim sheet = os.CreateObject(Of APCSheetHeader)()
        sheet.ShortName = name
        sheet.APCParameters = os.CreateObject(Of APCParameters)()
        sheet.APCParameters.NumberGenerator = TestDatabase.Generator(os, name)
        sheet.APCParameters.ReportDataReviewSheet = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = name, .DataTypeName = GetType(APCSheetByTerritorial).FullName}
        Dim funding = os.CreateObject(Of ProductsFunding)()
        funding.Products = os.CreateObject(Of Products)()
        funding.Products.ProductNumber = name
        funding.Products.ShortName = name
        funding.MaxContractQuantity = 100
        funding.FundingHatoHUF = 25000
        funding.ProductExpirationDate = eMonths.eJuly
        ' Committed so that later object spaces and the controllers' popups can look these objects
        ' up.
        os.CommitChanges()
        Return sheet
    End Function

    Private Shared Function Nested(ByVal app As DevExpress.ExpressApp.XafApplication, ByVal os As XPObjectSpace, ByVal sheet As APCSheetHeader, ByVal member As String) As DevExpress.ExpressApp.ListView
        ' The view id is built from the member name. For example, "APCSheetByProducts" gives
        ' "APCSheetHeader_APCSheetByProducts_ListView", so the model must hold that id. The
        ' PropertyCollectionSource lists that collection of the given sheet, and False makes the
        ' view a nested one.
        Dim info = DevExpress.ExpressApp.XafTypesInfo.Instance.FindTypeInfo(GetType(APCSheetHeader)).FindMember(member)
        Return app.CreateListView("APCSheetHeader_" & member & "_ListView", New PropertyCollectionSource(os, GetType(APCSheetHeader), sheet, info), False)
    End Function

    ''' <summary>Adds parcels 0123/4 of 12.5 and 0456/1 of 7.5 of the sheet's funded product through the new-parcel action of the window's parcels list.</summary>
    Private Shared Sub AddParcels(ByVal app As DevExpress.ExpressApp.XafApplication, ByVal window As DevExpress.ExpressApp.Frame, ByVal name As String)
        ' Areas 12.5 and 7.5 add up to 20, the total that the tests assert after this call.
        For Each parcel In {Tuple.Create("0123/4", 12.5), Tuple.Create("0456/1", 7.5)}
            TestDatabase.AcceptPopup(Of APCSheetVC)(app, window, "aAPCSheetByTerritorial_New",
                Sub(v)
                    Dim p = CType(v.CurrentObject, APCSheetByTerritorial_New_PopUp)
                    p.City = "Szeged"
                    p.LotNumber = parcel.Item1
                    p.Area = parcel.Item2
                    ' The funding is found in the popup's own object space by its product number.
                    p.Products = v.ObjectSpace.FindObject(Of ProductsFunding)(CriteriaOperator.Parse("Products.ProductNumber=?", name))
                End Sub)
        Next
    End Sub

    <Fact>
    Public Sub ParcelsOfASheetMakeItsProductRowAndAReviewSheetThatIsPrinted()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim sheet = NewSheet(os, name)
            Dim window = Show(app, Nested(app, os, sheet, "APCSheetByTerritorial"))
            AddParcels(app, window, name)
            ' The parcels were stored by the action, so the sheet's collections are reloaded
            ' before they are read.
            os.Refresh()
            ' one product row holds both parcels' area, and so does the sheet
            Dim product = sheet.APCSheetByProducts.Single()
            ' 12.5 + 7.5 = 20 on the single product row.
            Assert.Equal(20.0, product.ContractQuantity)
            Assert.Equal(20.0, sheet.TerritorialArea)
            Dim productList = Nested(app, os, sheet, "APCSheetByProducts")
            productList.SetSelection({product}.ToList())
            ' The product row is selected on a separate nested list, and that list is passed as
            ' the view the action runs on.
            Run(Of APCSheetVC)(window, productList, "aAPCSheetHeader_CreateAPCSheetreviewHeader")
            ' The review is found by the product row's Oid, so it is the one this action made.
            Dim review = os.FindObject(Of APCSheetReviewHeader)(CriteriaOperator.Parse("APCSheetByProducts.Oid=?", product.Oid))
            ' The description has the form DocumentNumber, then " - ", then the sheet's short
            ' name.
            Assert.Equal(sheet.DocumentNumber & " - " & name, review.Description)
            Assert.Equal({"0123/4", "0456/1"}, review.APCSheetReviewRows.Select(Function(r) r.APCSheetByTerritorial.LotNumber).OrderBy(Function(l) l))
            ' The sheet's review report is given to the review and committed before the print
            ' runs.
            review.ReportData = sheet.APCParameters.ReportDataReviewSheet
            os.CommitChanges()
            window.SetView(app.CreateDetailView(os, "APCSheetReviewHeader_DetailView", True, review))
            ' The preview capture is set up before the print. Single() then requires exactly one
            ' preview, and it must carry the review's Oid.
            Dim previewed = Previews(window)
            Run(Of APCSheetReview_VC)(window, window.View, "aAPCSheetReviewHeader_Print")
            Assert.Contains(review.Oid.ToString(), previewed.Single())
            ' on the sheet's form a parcel taken out of use shows at once in the presentation rows, as one without a product
            Dim form = app.CreateDetailView(os, "APCSheetHeader_DetailView", True, sheet)
            window.SetView(form)
            ' Builds the form's controls through the application's WinShowViewStrategy; the cast
            ' requires the application to use that strategy.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(form, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim parcels = CType(form.FindItem("APCSheetByTerritorial"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            Dim presentation = CType(form.FindItem("APCSheetPresentation"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.CollectionSource
            ' Before the change, every presentation row has a product.
            Assert.DoesNotContain(presentation.List.Cast(Of APCSheetPresentation)(), Function(p) p.Products Is Nothing)
            parcels.ListView.SetSelection({sheet.APCSheetByTerritorial.Single(Function(p) p.LotNumber = "0456/1")}.ToList())
            ' DoExecute runs the simple action straight on the parcels editor's own frame, with no
            ' popup.
            CType(parcels.Frame.GetController(Of APCSheetVC)().Actions("aAPCSheetByTerritorial_InvolvedOUT"), DevExpress.ExpressApp.Actions.SimpleAction).DoExecute()
            ' Without any os.Refresh, the presentation now holds a product-less row with the 7.5
            ' of parcel 0456/1.
            Assert.Contains(presentation.List.Cast(Of APCSheetPresentation)(), Function(p) p.Products Is Nothing AndAlso p.Area = 7.5)
        End Using
    End Sub

    ''' <summary>Parcels added by the new-parcel action raise the sheet's areas; deleted, by themselves or with their product row, they lower them again.</summary>
    <Fact>
    Public Sub ParcelsDeletedFromASheetTakeTheirAreaOffItsTotals()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim sheet = NewSheet(os, name)
            Dim parcels = Nested(app, os, sheet, "APCSheetByTerritorial")
            Dim window = Show(app, parcels)
            AddParcels(app, window, name)
            os.Refresh()
            ' The refreshed sheet collection supplies the object to select.
            parcels.SetSelection({sheet.APCSheetByTerritorial.Single(Function(p) p.LotNumber = "0456/1")}.ToList())
            Run(Of APCSheetVC)(window, parcels, "aAPCSheetByTerritorial_Delete")
            os.Refresh()
            ' 20 − 7.5 = 12.5, for both the territorial and the management area.
            Assert.Equal({12.5, 12.5}, {sheet.TerritorialArea, sheet.ManagementTerritorialArea})
            ' the product row deleted takes its last parcel with it
            Dim products = Nested(app, os, sheet, "APCSheetByProducts")
            products.SetSelection({sheet.APCSheetByProducts.Single()}.ToList())
            ' Deleting the product row also removes the remaining parcel 0123/4, so both totals
            ' drop from 12.5 to 0.
            Run(Of APCSheetVC)(window, products, "aAPCSheetByProducts_Delete")
            os.Refresh()
            Assert.Equal({0.0, 0.0}, {sheet.TerritorialArea, sheet.ManagementTerritorialArea})
        End Using
    End Sub

    ''' <summary>The lot numbers a parcels list of the sheet's form shows, in lot number order.</summary>
    Private Shared Function Lots(ByVal list As DevExpress.ExpressApp.Editors.ViewItem) As String
        ' Sorted, so the text does not depend on list order. An empty list gives an empty string,
        ' which is what the test expects right after the form opens.
        Return String.Join(",", CType(list, DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.CollectionSource.List.Cast(Of APCSheetByTerritorial)().Select(Function(p) p.LotNumber).OrderBy(Function(l) l))
    End Function

    ''' <summary>
    ''' In the sheet's form a parcel involved out leaves its parcels list for the not-involved one (the
    ''' second list of the collection, where its actions are) and is involved in again from there; each
    ''' action's refresh of the form's object space shows it in its list, numbered after the involved ones.
    ''' </summary>
    <Fact>
    Public Sub AParcelInvolvedOutShowsInTheNotInvolvedListOnlyUntilInvolvedInAgain()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim sheet = NewSheet(os, name)
            Dim form = app.CreateDetailView(os, "APCSheetHeader_DetailView", True, sheet)
            ' The two editors of the form that the test compares: the involved parcels and the
            ' not-involved ones.
            Dim involved = CType(form.FindItem("APCSheetByTerritorial"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            Dim notInvolved = CType(form.FindItem("APCSheetByTerritorial_No"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
            Assert.Equal({"", ""}, {Lots(involved), Lots(notInvolved)})
            For Each lot In {"0123/4", "0456/1"}
                ' The popup runs on the editor's nested frame rather than on a window.
                TestDatabase.AcceptPopup(Of APCSheetVC)(app, involved.Frame, "aAPCSheetByTerritorial_New",
                    Sub(v)
                        Dim p = CType(v.CurrentObject, APCSheetByTerritorial_New_PopUp)
                        p.LotNumber = lot
                        p.Area = 12.5
                        p.Products = v.ObjectSpace.FindObject(Of ProductsFunding)(CriteriaOperator.Parse("Products.ProductNumber=?", name))
                    End Sub)
            Next
            ' The selection is drawn from the editor's own collection source, so it holds the
            ' objects that list shows.
            involved.ListView.SetSelection(involved.ListView.CollectionSource.List.Cast(Of APCSheetByTerritorial)().Where(Function(p) p.LotNumber = "0456/1").Cast(Of Object)().ToList())
            CType(involved.Frame.GetController(Of APCSheetVC)().Actions("aAPCSheetByTerritorial_InvolvedOUT"), DevExpress.ExpressApp.Actions.SimpleAction).DoExecute()
            ' After the involve-out action, one lot sits in each list.
            Assert.Equal({"0123/4", "0456/1"}, {Lots(involved), Lots(notInvolved)})
            ' Everything in the not-involved list is selected, which at this point is only 0456/1.
            notInvolved.ListView.SetSelection(notInvolved.ListView.CollectionSource.List.Cast(Of Object)().ToList())
            ' Involving a parcel in again takes a funding, chosen by the sheet's product number.
            TestDatabase.AcceptPopup(Of APCSheetVC)(app, notInvolved.Frame, "aAPCSheetByTerritorial_InvolvedIN",
                Sub(v) CType(v.CurrentObject, APCSheetByTerritorial_InvolvedIN_PopUp).ProductsFunding = v.ObjectSpace.FindObject(Of ProductsFunding)(CriteriaOperator.Parse("Products.ProductNumber=?", name)))
            Assert.Equal({"0123/4,0456/1", ""}, {Lots(involved), Lots(notInvolved)})
            ' the parcel involved in again follows the one involved parcel: the count is taken of the stored rows
            Assert.Equal(2, sheet.APCSheetByTerritorial.Single(Function(p) p.LotNumber = "0456/1").RowIndex)
            ' a not-in-use parcel deleted leaves the others numbered from 1 in their order, numbered here
            ' against the order of their keys, the order the rows are read in
            Dim byKey = {"3", "2", "1"}.Select(Function(l) New APCSheetByTerritorial(os.Session) With {.APCSheetHeader = sheet, .Area = 1, .Involved = False}).OrderBy(Function(p) p.Oid.ToString()).ToList()
            For i = 0 To 2
                byKey(i).LotNumber = (3 - i).ToString()
                byKey(i).RowIndex = 3 - i
            Next
            os.CommitChanges()
            ' byKey(1) is lot "2", the middle one.
            notInvolved.ListView.SetSelection({byKey(1)}.ToList())
            CType(notInvolved.Frame.GetController(Of APCSheetVC)().Actions("aAPCSheetByTerritorialNo_Delete"), DevExpress.ExpressApp.Actions.SimpleAction).DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Dim left = check.GetObjects(Of APCSheetByTerritorial)(CriteriaOperator.Parse("APCSheetHeader.Oid=? AND Involved=False", sheet.Oid))
                ' Read from a fresh space, so these are stored values. Lots "1" and "3" remain,
                ' and they are renumbered 1 and 2 by lot order, giving "1:1" and "3:2".
                Assert.Equal({"1:1", "3:2"}, left.Select(Function(p) p.LotNumber & ":" & p.RowIndex).OrderBy(Function(x) x))
            End Using
            ' the accepted sheet's contracts are made for all selected rows or, where one has no funding, for none
            Dim funded = sheet.APCSheetByProducts.Single()
            ' Only the funded product's funding gets a contract template.
            os.FindObject(Of ProductsFunding)(CriteriaOperator.Parse("Products.ProductNumber=?", name)).ContractTemplate = New ContractTemplate(os.Session) With {.DocumentBody = "body"}
            ' A second product row whose product has no funding at all.
            Dim unfunded As New APCSheetByProducts(os.Session) With {.APCSheetHeader = sheet, .Products = New Products(os.Session) With {.ProductNumber = name & "U"}}
            ' The sheet is accepted and committed before the contracts action runs.
            sheet.APCStatus = eAPCStatus.eAccepted
            os.CommitChanges()
            CType(form.FindItem("APCSheetByProducts"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.SetSelection({funded, unfunded}.ToList())
            ' Show wraps the form in a window for the action, and the expected error text must
            ' appear among the step's messages.
            Assert.Contains("Váratlan hiba", MessagesOf(Sub() Run(Of APCSheetVC)(Show(app, form), form, "aAPCSheetHeaderCreate_Contracts")))
            Assert.Null(funded.Contracts)
            ' Besides no contract on the funded row, the test's object space holds no pending
            ' changes, so nothing was half made.
            Assert.False(os.IsModified)
        End Using
    End Sub

    ''' <summary>A sales policy's print takes the sales policy report of its own company's APC parameters.</summary>
    <Fact>
    Public Sub ASalesPolicyIsPrintedWithItsCompanysParameters()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim policy = os.CreateObject(Of APCSheetByProductsSalesPolicyH)()
            ' Each company gets its own parameters and CustomersFrom. The policy is reassigned on
            ' each pass, so it ends with company B's.
            For Each company In {"A", "B"}
                Dim parameters = os.CreateObject(Of APCParameters)()
                parameters.CustomersFrom = os.CreateObject(Of CustomersFrom)()
                parameters.ReportDataSalesPolicy = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = name & company, .DataTypeName = GetType(APCSheetByProductsSalesPolicyR).FullName}
                policy.CustomersFrom = parameters.CustomersFrom
            Next
            os.CommitChanges()
            Dim window = Show(app, app.CreateDetailView(os, "APCSheetByProductsSalesPolicyH_DetailView", True, policy))
            Dim printed As String = Nothing
            AddHandler window.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().CustomShowPreview,
                Sub(s, e)
                    printed = CType(e.ReportData, DevExpress.Persistent.BaseImpl.ReportData).Name
                    e.Handled = True
                End Sub
            Run(Of APCSheetVC)(window, window.View, "aAPCSheet_PSPH_Print")
            ' The report used is name+"B", the one of the company the policy points to.
            Assert.Equal(name & "B", printed)
        End Using
    End Sub

    ''' <summary>
    ''' A file dragged from the file system onto a customer's row of the Outlook customer list (the
    ''' drop as the grid's rows get it) becomes the customer's file attachment.
    ''' </summary>
    <Fact>
    Public Sub AFileDroppedOnACustomerBecomesItsAttachment()
        Dim name As String = NewName()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), name & ".txt")
        ' "seed offer" is 10 characters, and WriteAllText writes UTF-8 without a byte-order mark,
        ' which gives the 10-byte size checked below.
        IO.File.WriteAllText(file, "seed offer")
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim customer = os.CreateObject(Of Customers)()
            customer.Name = name
            os.CommitChanges()
            Dim list = app.CreateListView(os, "Customers_ListView_CRM_Outlook", True)
            ' The criteria key "test" narrows the list to this customer, so its first row is this
            ' customer.
            list.CollectionSource.Criteria("test") = CriteriaOperator.Parse("Oid=?", customer.Oid)
            Show(app, list)
            TestDatabase.OnFirstRow(app, list,
                Sub(table, onRow)
                    Dim data As New System.Windows.Forms.DataObject(System.Windows.Forms.DataFormats.FileDrop, {file})
                    ' OnDragDrop is protected on Control, so it is reached by reflection and
                    ' raises the DragDrop event that a real drop would raise.
                    Dim drop = GetType(System.Windows.Forms.Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    ' The drop carries the file as FileDrop data, at the row's point, with Copy as
                    ' both the allowed and the chosen effect.
                    drop.Invoke(table, {New System.Windows.Forms.DragEventArgs(data, 0, onRow.X, onRow.Y, System.Windows.Forms.DragDropEffects.Copy, System.Windows.Forms.DragDropEffects.Copy)})
                End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim attached = check.FindObject(Of CustomersFileAttachment)(CriteriaOperator.Parse("Customers.Oid=?", customer.Oid))
                ' The attachment's short name is the file's name together with its extension.
                Assert.Equal(name & ".txt", attached.ShortName)
                Assert.Equal(10, attached.File.Size)
            End Using
        End Using
    End Sub

    ''' <summary>A sheet cloned with its rows and the copy saved: the copy gets copies of the rows, the original keeps its own.</summary>
    <Fact>
    Public Sub ACloneOfASheetCopiesItsRowsAndTheOriginalKeepsThem()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim sheet = NewSheet(os, name)
            Dim parcel As New APCSheetByTerritorial(os.Session) With {.APCSheetHeader = sheet, .LotNumber = "0123/4", .Area = 12.5}
            ' The rows are created straight in the session, not through actions, and are committed
            ' with the sheet.
            Dim product As New APCSheetByProducts(os.Session) With {.APCSheetHeader = sheet, .ContractQuantity = 12.5}
            os.CommitChanges()
            Dim list = app.CreateListView(os, "APCSheetHeader_ListView", True)
            list.SetSelection({sheet}.ToList())
            Dim window = Show(app, list)
            Dim opened As DevExpress.ExpressApp.View = Nothing
            ' Attached before Run so that it catches the view the clone action creates.
            AddHandler window.GetController(Of APCSheetVC)().Actions("aCloneAPCSheet").Executed, Sub(s, e) opened = e.ShowViewParameters.CreatedView
            Run(Of APCSheetVC)(window, list, "aCloneAPCSheet")
            Dim copy = CType(opened.CurrentObject, APCSheetHeader)
            ' The copy is saved through the object space of the view that was opened.
            opened.ObjectSpace.CommitChanges()
            Using check = TestDatabase.NewObjectSpace(app)
                ' The original still holds exactly its own row keys.
                Assert.Equal({parcel.Oid}, check.GetObjectByKey(Of APCSheetHeader)(sheet.Oid).APCSheetByTerritorial.Select(Function(p) p.Oid))
                Assert.Equal({product.Oid}, check.GetObjectByKey(Of APCSheetHeader)(sheet.Oid).APCSheetByProducts.Select(Function(p) p.Oid))
                ' The copy holds rows with the same values; since the original kept its keys,
                ' these are separate rows.
                Assert.Equal({"0123/4:12.5"}, check.GetObjectByKey(Of APCSheetHeader)(copy.Oid).APCSheetByTerritorial.Select(Function(p) p.LotNumber & ":" & p.Area))
                Assert.Equal({12.5}, check.GetObjectByKey(Of APCSheetHeader)(copy.Oid).APCSheetByProducts.Select(Function(p) p.ContractQuantity))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' NewSheet attaches no original document. Asking for eSigned must show the refusal message,
    ''' and the stored status stays eRegistered.
    ''' </summary>
    <Fact>
    Public Sub ASheetWithoutItsOriginalDocumentIsNotSigned()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim sheet = NewSheet(os, name)
            Dim window = Show(app, app.CreateDetailView(os, "APCSheetHeader_DetailView", True, sheet))
            Assert.Contains("Nincs becsatolva az eredeti dokumentum", MessagesOf(Sub() TestDatabase.AcceptPopup(Of APCSheetVC)(app, window, "aAPCSheetHeaderSetAPCStatus", Sub(v) CType(v.CurrentObject, APCSheetHeaderSetAPCStatus_PopUp).APCStatus = eAPCStatus.eSigned)))
            Using check = TestDatabase.NewObjectSpace(app)
                Assert.Equal(eAPCStatus.eRegistered, check.GetObjectByKey(Of APCSheetHeader)(sheet.Oid).APCStatus)
            End Using
        End Using
    End Sub
End Class
