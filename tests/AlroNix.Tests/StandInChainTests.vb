Imports DevExpress.ExpressApp.Win.Editors
Imports AlroNix.Module
Imports R = AlroNix.Tests.RegistryChainTests

''' <summary>
''' The framework stand-in's rules the program's views rest on: the columns of a class over a
''' database view (its members are public fields) read their values; a document's row actions
''' show on the forms that hold their action container only; the product gantt's column popup
''' starts from ungrouped columns the user can type into; a list the main window's navigation opens
''' gets its own view controllers (what the last list's switched off stays with them), and the list it
''' leaves tells its deactivated controllers of no selection.
''' </summary>
Public Class StandInChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    <Fact>
    Public Sub BookingList_ColumnsOfTheViewClassesFieldsShowTheRowsValues()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim registry = R.TypedInvoice(app, window, New R.Books(TestDatabase.NewObjectSpace(app)))
            R.ToBookingStep(app, window, registry)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim list = app.CreateListView("GLAccountRowsforBookEntry_ListView", app.CreateCollectionSource(os, GetType(GLAccountRowsforBookEntry), "GLAccountRowsforBookEntry_ListView"), True)
            window.SetView(list)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, Nothing)
            Dim grid = CType(list.Editor, GridListEditor).GridView
            Dim ours = Enumerable.Range(0, grid.RowCount).Where(Function(i) CType(grid.GetRow(i), GLAccountRowsforBookEntry).RegistryHeader.Oid = registry.Oid).ToList()
            Assert.Equal({4000.0, 6000.0, 6350.0, 6350.0}, ours.Select(Function(i) CDbl(grid.GetRowCellValue(i, "AmountHUF"))).OrderBy(Function(a) a).ToArray())
            Assert.Equal("Amount HUF", grid.Columns("AmountHUF").Caption)
        End Using
    End Sub

    <Fact>
    Public Sub RowActions_ShowOnTheFormOfTheirOwnDocumentOnly()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim window = Show(app, app.CreateDetailView(os, "OfferInHeader_DetailView", True, os.CreateObject(Of OfferInHeader)()))
            Dim template As New DevExpress.ExpressApp.Win.FrameTemplate(CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy), window, False)
            Dim shown = Function() template.VisibleActions().Select(Function(a) a.Id).ToList()
            Assert.Contains("aTotable_OfferIn", shown())
            Assert.DoesNotContain("aTotable_ConProd_Receivables", shown())
            window.SetView(app.CreateDetailView(os, "ContractProductHeader_DetailView_Receivables", True, os.CreateObject(Of ContractProductHeader)()))
            Assert.Contains("aTotable_ConProd_Receivables", shown())
            Assert.DoesNotContain("aTotable_OfferIn", shown())
        End Using
    End Sub

    <Fact>
    Public Sub GanttColumnPopup_OffersTheListsColumnsUngroupedForTyping()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim window = Show(app, app.CreateDetailView(os, "ProductsGant_DetailView", True, os.CreateObject(Of ProductsGant)()))
            Dim popup = CType(window.GetController(Of AlroNix.Module.Win.ProductsGant_VC)().Actions("aProductsGant_SetGantItemColumn"), DevExpress.ExpressApp.Actions.PopupWindowShowAction).GetPopupWindowParams().View
            Dim columns = CType(popup, DevExpress.ExpressApp.ListView).CollectionSource.List.Cast(Of ProductsGant_SetGantItemColumn_PopUp)().ToList()
            Assert.True(columns.Count > 1)
            ' a chart is grouped by the one column the user picks (other runs may have picked one)
            Assert.True(columns.Where(Function(c) c.IsGroupColumn).Count() <= 1)
            Assert.True(CType(popup, DevExpress.ExpressApp.ListView).Model.AllowEdit)
        End Using
    End Sub

    <Fact>
    Public Sub MainWindow_TheNextListDecidesNewAfterTheTransferedBankTransfers()
        Using app = LoggedOnApplication()
            ' the navigation and the view controllers only: the main window's alert controller starts timers that would outlive the test
            Dim controllers = app.CreateControllers(GetType(ViewController))
            controllers.Add(New AlroNix.Module.Win.SISShowNavigationItemController())
            Using window As New Window(app, TemplateContext.ApplicationWindow, True, controllers.ToArray()), form As New DevExpress.ExpressApp.Win.MainForm(app, window)
                Dim navigation = window.GetController(Of DevExpress.ExpressApp.SystemModule.ShowNavigationItemController)().ShowNavigationItemAction
                For Each id In {"RegistryBankTransfer_ListView_Transfered", "FixedAssetsCard_ListView"}
                    navigation.DoExecute(navigation.Items.SelectMany(Function(g) g.Items).First(Function(i) i.Id = id))
                Next
                Assert.Equal("FixedAssetsCard_ListView", window.View.Id)
                Assert.True(window.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().NewObjectAction.Active)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MainWindow_LeavingAContractsListRaisesNoSelectionToItsDeactivatedController()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim contract = os.CreateObject(Of Contracts)()
            contract.ShortName = "N" & Guid.NewGuid().ToString("N").Substring(0, 8)
            contract.State = State.Signed
            os.CommitChanges()
            Dim controllers = app.CreateControllers(GetType(ViewController))
            controllers.Add(New AlroNix.Module.Win.SISShowNavigationItemController())
            Using window As New Window(app, TemplateContext.ApplicationWindow, True, controllers.ToArray()), form As New DevExpress.ExpressApp.Win.MainForm(app, window)
                form.Show()
                Dim navigation = window.GetController(Of DevExpress.ExpressApp.SystemModule.ShowNavigationItemController)().ShowNavigationItemAction
                ' ContractsVC handles the selection of the Contracts_ListView_* lists (ContractsVC.SelectionCloneAndInvoice.vb) while it is active on them
                For Each id In {"Contracts_ListView_Signed", "Contracts_ListView", "Contracts_ListView_Technical", "FixedAssetsCard_ListView"}
                    navigation.DoExecute(navigation.Items.SelectMany(Function(g) g.Items).First(Function(i) i.Id = id))
                    Assert.Equal(id, window.View.Id)
                Next
            End Using
        End Using
    End Sub
End Class
