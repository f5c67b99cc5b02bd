Imports AlroNix.Module

''' <summary>
''' The program's controllers on its views: a window made by the application holds the modules'
''' controllers, the one targeting a view's class activates on its list view with its action, and the
''' action stays off where the view is of another class; a list whose model asks for a criteria opens
''' its filter view first.
''' </summary>
Public Class ViewTests
    <Fact>
    Public Sub ControllerAndActionFollowTheViewTheyTarget()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Using window = app.CreateWindow(TemplateContext.View, Nothing, False)
                Dim controller = window.GetController(Of CurrencyRateVC)()
                Assert.NotNull(controller)
                ' The controller exists before any view is set, but its action is checked against
                ' the view the window currently shows.
                window.SetView(app.CreateListView(os, GetType(CurrencyRate), True))
                Dim action = controller.Actions("aSyncroniseMNBCurrencyRate")
                Assert.True(action.Fits(window.View))
                window.SetView(app.CreateListView(os, GetType(CurrencyName), True))
                Assert.False(action.Fits(window.View))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ListWhoseUsersModelAsksForACriteriaOpensItsFilterFirstAndTheUsersSavedFilterLimitsIt()
        ' "V" plus 9 hex characters makes a 10-character user name, unique per run, so users left
        ' in the shared database by earlier runs are not matched.
        Dim name As String = "V" & Guid.NewGuid().ToString("N").Substring(0, 9)
        ' This SysAdmin application only creates the user and is disposed before the user logs on.
        Using app = LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app)
            ' the user's own model, in the database, asks for a criteria before the currency list
            Dim store = os.CreateObject(Of XmlStore)()
            store.User = os.CreateObject(Of XmlUser)()
            store.User.User = os.CreateObject(Of DevExpress.Persistent.BaseImpl.User)()
            store.User.User.UserName = name
            store.User.User.SetPassword("pw")
            ' LoggedOnApplication hands a named user UserStore, which reads this model difference
            ' from the database, so the commit must come before that logon.
            store.XmlData = "<Application><Views><ListView Id=""CurrencyName_ListView"" RequireCriteriaBeforeView=""True"" /></Views></Application>"
            os.CommitChanges()
        End Using
        Using app = LoggedOnApplication(name)
            ' The window is built as an application window with a main form so that the navigation
            ' action exists; the two program controllers are added to the application's view
            ' controllers.
            Dim controllers = app.CreateControllers(GetType(ViewController))
            controllers.AddRange({New AlroNix.Module.Win.SISShowNavigationItemController(), New AlroNix.Module.Win.ShowFilterDialogController()})
            Using window As New Window(app, TemplateContext.ApplicationWindow, True, controllers.ToArray()), form As New DevExpress.ExpressApp.Win.MainForm(app, window)
                Dim navigation = window.GetController(Of DevExpress.ExpressApp.SystemModule.ShowNavigationItemController)().ShowNavigationItemAction
                Dim open = Function() As ViewFilterContainer
                               ' The navigation groups are flattened to find the currency list's
                               ' item; because the user's model asks for a criteria, the view
                               ' shown is the filter object's view, and the cast fails otherwise.
                               navigation.DoExecute(navigation.Items.SelectMany(Function(g) g.Items).First(Function(i) i.Id = "CurrencyName_ListView"))
                               Return CType(window.View.CurrentObject, ViewFilterContainer)
                           End Function
                open().Criteria = "ShortName = 'EUR'"
                ' The saved filter is named after the user, so the Where below selects only the
                ' filter from this run.
                Assert.True(AcceptPopup(Of ViewFilterContainerVC)(app, window, "aSaveCriteria", Sub(v) CType(v.CurrentObject, ViewFilterContainerSaved).ShortName = name))
                ' the next time the list is opened, the user's own filter is listed and loads
                open()
                Dim saved = CType(CType(window.View, DetailView).FindItem("ViewFilterContainerSaved"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
                ' Only this run's saved filter is selected, so aLoadCriteria loads "ShortName =
                ' 'EUR'".
                saved.SetSelection(saved.CollectionSource.List.Cast(Of ViewFilterContainerSaved)().Where(Function(f) f.ShortName = name).ToList())
                Run(Of ViewFilterContainerVC)(window, window.View, "aLoadCriteria")
                Dim shown As DevExpress.ExpressApp.ListView = Nothing
                ' The handler records the list view the dialog's accept creates; if aFindRecords
                ' never accepts, shown stays Nothing and the next assertion fails.
                AddHandler window.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController)().AcceptAction.Executed, Sub(s, e) shown = CType(e.ShowViewParameters.CreatedView, DevExpress.ExpressApp.ListView)
                Run(Of ViewFilterContainerVC)(window, window.View, "aFindRecords")
                Assert.Equal({"EUR"}, shown.CollectionSource.List.Cast(Of CurrencyName)().Select(Function(c) c.ShortName).ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ListPrintPreviewOfACompanyWithoutADefaultOwnCompanyShowsThePreview()
        Using app = LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' the test database's own companies are none of them the default
            Dim list = app.CreateListView(os, GetType(CurrencyName), True)
            window.SetView(list)
            ' Creates the list's controls as a shown window would, without showing a form.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            TestDatabase.Dialogs.Messages.Clear()
            window.GetController(Of AlroNix.Module.Win.CustomPrintingController)().PrintPreviewAction.DoExecute()
            ' The preview form is modal, so DialogCloser closes it and keeps its title; a single
            ' entry means no other box was shown.
            Assert.Equal({"Print Preview"}, TestDatabase.Dialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ARecordOfAClassLockedBeforeEditOpensWithoutALockErrorAfterTheWindowShowedAnotherList()
        Using app = LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' The lock setting is changed in the running application's model for this class only.
            CType(app.Model.BOModel.GetNode(GetType(CurrencyName).FullName), IModelClassAllowSort).LockObjectBeforeEdit = True
            Dim currency = os.CreateObject(Of CurrencyName)()
            currency.ShortName = "L" & Guid.NewGuid().ToString("N").Substring(0, 8)
            os.CommitChanges()
            window.SetView(app.CreateListView(os, GetType(Contacts), True)) ' another list first, then the currencies
            Dim list = app.CreateListView(os, GetType(CurrencyName), True)
            window.SetView(list)
            list.CurrentObject = currency
            TestDatabase.Dialogs.Messages.Clear()
            window.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController)().OpenObjectAction.DoExecute()
            Assert.Empty(TestDatabase.Dialogs.Messages)
            ' Opening the record wrote exactly one lock row, whose key is the currency's Oid as
            ' text.
            Assert.Single(os.GetObjects(Of LockingObject)(CriteriaOperator.Parse("ObjectKey = ?", currency.Oid.ToString())))
        End Using
    End Sub

    <Fact>
    Public Sub ACellSavedAtOnceWhoseSaveFailsLeavesTheSaveValidationOn()
        Using app = LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim currency = os.CreateObject(Of CurrencyName)()
            currency.ShortName = "V" & Guid.NewGuid().ToString("N").Substring(0, 8)
            os.CommitChanges()
            ' the short name's cell is saved as soon as it changes; a name too long for its column fails to save
            Dim list = app.CreateListView(os, GetType(CurrencyName), True)
            ' The cell now saves as soon as its value changes.
            CType(list.Model.Columns("ShortName"), IModelColumnExtender).InLineEditAutoCommit = True
            window.SetView(list)
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim grid = CType(list.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).GridView
            TestDatabase.Dialogs.Messages.Clear()
            ' Single finds the one grid row holding the new currency; 300 characters are used as a
            ' name too long for the column.
            grid.SetRowCellValue(Enumerable.Range(0, grid.RowCount).Single(Function(i) grid.GetRow(i) Is currency), "ShortName", New String("X"c, 300))
            Assert.NotEmpty(TestDatabase.Dialogs.Messages)
            ' After the failed save, the persistence validation controller must still be active.
            Assert.True(window.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active)
        End Using
    End Sub
End Class
