' Checks the application model and the main window's navigation after a database update. The first
' test reads which group the model puts GLCassa_ListView in. The second checks that a
' NavigationItemRole deactivates its item only for users of that role. The others check that
' navigation items open their views with the expected actions. MainWindow builds windows with only
' the program's navigation controller and NavigationItemPermission, and Opened runs the navigation
' action and captures the view it created. ItemShown logs the user on before building the window,
' because the permission is read when the window's controllers are made.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' The main window's navigation: the most derived class's NavigationItem decides its group, a
''' NavigationItemRole hides its item from the users of its role (006 NavigationItemPermission), and
''' an item of the model opens the view its ViewId names (007 SISShowNavigationItemController).
''' </summary>
Public Class NavigationTests
    <Fact>
    Public Sub DerivedNavigationItemWinsOverTheBaseClassFalse()
        Using app = TestDatabase.UpdatedApplication()
            ' Read from the model alone, without a window, so the group comes only from how the
            ' model merges the classes' NavigationItem values.
            Dim group As IModelNavigationItem = CType(app.Model, IModelApplicationNavigationItems).NavigationItems.Items("FinancialTransactions")
            Assert.NotNull(group.Items("GLCassa_ListView"))
        End Using
    End Sub

    <Fact>
    Public Sub NavigationItemRoleHidesItsItemForAUserOfTheRoleAndTheUsersNavigationKeepsTheStoredNavigationRecords()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            ' A fresh name per run keeps the role, both users and the navigation record unique in
            ' the shared database.
            Dim name As String = "Nav" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim role = os.CreateObject(Of Role)()
            role.Name = name
            Dim inRole = os.CreateObject(Of User)()
            inRole.UserName = name
            ' Both users get "pw", the password ItemShown logs on with.
            inRole.SetPassword("pw")
            inRole.Roles.Add(role)
            ' The second user has no role at all, so the rule must not reach it.
            Dim other = os.CreateObject(Of User)()
            other.UserName = name & "x"
            other.SetPassword("pw")
            ' The rule ties the new role to the navigation item id that it hides.
            Dim rule = os.CreateObject(Of NavigationItemRole)()
            rule.Role = role
            rule.ChoiceActionItemId = "GLCassa_ListView"
            ' A stored navigation record under the test's name, checked after both logons to make
            ' sure it is still there.
            os.CreateObject(Of ModelNavigation)().Name = name
            os.CommitChanges()
            ' The same item is inactive for the role's user and active for the other user, so the
            ' hiding follows the role and not the item.
            Assert.False(ItemShown(app, name, "GLCassa_ListView"))
            Assert.True(ItemShown(app, name & "x", "GLCassa_ListView"))
            ' the navigation of users other than SysAdmin leaves the stored navigation records
            Assert.NotNull(TestDatabase.NewObjectSpace(app).FindObject(Of ModelNavigation)(CriteriaOperator.Parse("Name = ?", name)))
        End Using
    End Sub

    <Fact>
    Public Sub NavigationItemOpensItsViewId()
        Using app = TestDatabase.UpdatedApplication(), window = MainWindow(app)
            Assert.Equal("StorageInHeader_ListView_Editable", Opened(window, "StorageInHeader_ListView_Editable").Id)
        End Using
    End Sub

    <Fact>
    Public Sub ListsOnlyTheirJobsNameOpenFromTheNavigationWithTheirJob()
        ' Logged on, so each action's own conditions are evaluated for a real current user.
        Using app = TestDatabase.LoggedOnApplication(), window = MainWindow(app)
            For Each job In {"PCIGroup_ListView aPCIGenerate", "PCIGroupAging_ListView aGeneratePCIGroupAging", "ABRQueryHeader_ListView aPrintABRReport",
                             "BallanceHeader_ListView New", "StorageDate_ListView aGenerateStorageDate", "ImmovablesCostRecordEvents_ListView aCreateContractRows_Costs",
                             "OfferAskIn_ListView New", "OfferAskOut_ListView New", "OfferAnswerIn_ListView New", "OfferAnswerOut_ListView New", "IntrastatHeader_ListView New",
                             "APCSheetByProductsSalesPolicyH_ListView New", "StorageLocation_ListView aStorageLocationsPrint", "Technologies_ListView New"}
                ' Each entry holds a view id and an action id split on the one space. The whole
                ' entry is passed as the assertion message, so a failure names its pair.
                Dim ids = job.Split(" "c)
                Dim view = Opened(window, ids(0))
                Using shown = TestDatabase.Show(app, view)
                    ' Looks the action up by id across every controller of the shown frame. First
                    ' throws when no controller has it.
                    Assert.True(shown.Controllers.SelectMany(Function(c) c.Actions).First(Function(a) a.Id = ids(1)).Fits(view), job)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The view that the main window's navigation item opens.</summary>
    Private Function Opened(ByVal window As Window, ByVal id As String) As DevExpress.ExpressApp.View
        Dim action = window.GetController(Of ShowNavigationItemController)().ShowNavigationItemAction
        Dim view As DevExpress.ExpressApp.View = Nothing
        ' DoExecute returns nothing, so the view is captured from the Executed event's
        ' ShowViewParameters. It stays Nothing when the action shows no view.
        AddHandler action.Executed, Sub(s, e) view = e.ShowViewParameters.CreatedView
        action.DoExecute(action.Items.Find(id))
        Return view
    End Function

    ''' <summary>A main window with the program's navigation controllers (the others need a display).</summary>
    Private Function MainWindow(ByVal app As XafApplication) As Window
        ' Passing the controllers explicitly gives the window only these two, so the test does not
        ' depend on the other window controllers.
        Return New Window(app, TemplateContext.ApplicationWindow, True, New AlroNix.Module.Win.SISShowNavigationItemController(), New NavigationItemPermission())
    End Function

    ''' <summary>Logs the user on and tells whether the main window's navigation shows the item.</summary>
    Private Function ItemShown(ByVal app As XafApplication, ByVal userName As String, ByVal id As String) As Boolean
        Using os = app.CreateObjectSpace()
            ' The logon sets the security system's current user for the whole application, so the
            ' window built next sees this user's permissions.
            app.Security.Logon(os, New AuthenticationStandardLogonParameters With {.UserName = userName, .Password = "pw"})
        End Using
        Using window = MainWindow(app)
            ' Active turns false when NavigationItemPermission has hidden the item for the
            ' logged-on user.
            Return window.GetController(Of ShowNavigationItemController)().ShowNavigationItemAction.Items.Find(id).Active
        End Using
    End Function
End Class
