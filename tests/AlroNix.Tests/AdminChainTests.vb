' Tests run the program's controllers end to end against the shared test database, each building
' its own application and window and naming its records with NewName so runs do not clash.
' ShowSelected puts chosen objects into a list in the window, and AcceptPopup is given a
' controller type, an action id and a callback that fills in the popup's view before OK; every
' such call is asserted True. LogOn switches an open application to another user (password "pw"),
' which is how the ItemShown, ActionShown and EntryShown probes check what that user sees. Most
' objects are committed before the action under test runs, because the popups and the later logons
' read them from the database through fresh object spaces.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.Module
Imports View = DevExpress.ExpressApp.View
Imports ListView = DevExpress.ExpressApp.ListView

''' <summary>
''' Administration chains through the program's own controllers: a role's navigation rule set in the
''' role editor hides an item from the role's user, queued e-mails of an HTML mail template are sent
''' to the mail server, a changed record shows its audit trail, a central list view layout is saved
''' and reset, a Business Directory entry disabled for a role is hidden from the role's user, the directory's zoom
''' shows its entries in a window of their own, an action disabled
''' for a role is gone for the role's user and enabled comes back.
''' </summary>
Public Class AdminChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    ''' <summary>
    ''' xUnit builds a new instance for every test, so clearing the shared dialog messages here
    ''' gives each test an empty list to check.
    ''' </summary>
    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>
    ''' "A" plus the first 9 hex digits of a new Guid, for example A3f9c0b12e, so every test's
    ''' users, roles and records have names of their own.
    ''' </summary>
    Private Shared Function NewName() As String
        Return "A" & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    ' The program's application on the test database with SysAdmin logged on.
    ''' <summary>Shows the objects selected in their class's list view in the window.</summary>
    Private Shared Function ShowSelected(ByVal app As XafApplication, ByVal window As Window, ByVal type As Type, ByVal selected As IEnumerable(Of Object)) As ListView
        ' A fresh object space for each list; the selected objects may come from another space, so
        ' each is fetched again through GetObject before the selection is set.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim list = app.CreateListView(os, type, True)
        window.SetView(list)
        list.SetSelection(selected.Select(Function(o) os.GetObject(o)).ToList())
        Return list
    End Function

    Private Shared Function NewRole(ByVal os As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal name As String) As Role
        ' Left uncommitted; the caller commits it together with whatever else it creates.
        Dim role = os.CreateObject(Of Role)()
        role.Name = name
        Return role
    End Function

    ''' <summary>A new role and a user of it of the same name (password pw).</summary>
    Private Shared Function RoleOfNewUser(ByVal os As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal name As String) As Role
        ' The user gets the role's own name, so a test that only keeps the name can later log on
        ' as that user.
        Dim role = NewRole(os, name)
        Dim user = os.CreateObject(Of User)()
        user.UserName = name
        user.SetPassword("pw")
        user.Roles.Add(role)
        Return role
    End Function

    Private Shared Sub LogOn(ByVal app As XafApplication, ByVal userName As String)
        Using os = app.CreateObjectSpace()
            ' The fixed password "pw" matches the one set by RoleOfNewUser and NewModelManager.
            app.Security.Logon(os, New AuthenticationStandardLogonParameters With {.UserName = userName, .Password = "pw"})
        End Using
    End Sub

    ''' <summary>Accepts the disable action's popup (pick) on the object selected in its list: the user does not see it; then the enable action's: seen again.</summary>
    Private Shared Sub DisableThenEnable(Of T As Controller)(ByVal app As XafApplication, ByVal window As Window, ByVal selected As Object, ByVal disable As String, ByVal enable As String, ByVal pick As Action(Of View), ByVal shown As Func(Of Boolean))
        ' The disable action runs first and the enable action second; id = enable is False on the
        ' first pass and True on the second, so the item must be hidden after disabling and
        ' visible again after enabling.
        For Each id In {disable, enable}
            ShowSelected(app, window, selected.GetType(), {selected})
            Assert.True(AcceptPopup(Of T)(app, window, id, pick))
            Assert.Equal(id = enable, shown())
        Next
    End Sub

    ''' <summary>Logs the user on and tells whether the main window's navigation shows the item.</summary>
    Private Shared Function ItemShown(ByVal app As XafApplication, ByVal userName As String, ByVal id As String) As Boolean
        LogOn(app, userName)
        ' The window gets the program's navigation controller together with a
        ' NavigationItemPermission, so the navigation items follow the logged-on user's rights.
        Using window As New Window(app, TemplateContext.ApplicationWindow, True, New AlroNix.Module.Win.SISShowNavigationItemController(), New NavigationItemPermission())
            Return window.GetController(Of ShowNavigationItemController)().ShowNavigationItemAction.Items.Find(id).Active
        End Using
    End Function

    ''' <summary>The role editor's disable and enable actions (pick: their popup's choice) on the role of a new user; shown: whether the user sees it.</summary>
    Private Shared Sub RoleDisableThenEnable(ByVal disable As String, ByVal enable As String, ByVal pick As Action(Of View), ByVal shown As Func(Of XafApplication, String, Boolean))
        Dim name As String = NewName()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim role = RoleOfNewUser(os, name)
            ' Committed before the actions, so the role and its user can be seen by the popup's
            ' list and by the logon in the shown probe.
            os.CommitChanges()
            ' The shown probe logs on as the new user, so after each action the check is made with
            ' that user's rights.
            DisableThenEnable(Of RolesModelSecurity)(app, window, role, disable, enable, pick, Function() shown(app, name))
        End Using
    End Sub

    <Fact>
    Public Sub RoleNavigationDisableHidesTheGroupFromTheRolesUserAndEnableShowsItAgain()
        ' The pick callback selects the Support navigation item in the popup's list, the same item
        ' ItemShown looks up.
        RoleDisableThenEnable("aRoleNavigationDisable", "aRoleNavigationEnable", Sub(v) CType(v, ListView).SetSelection(CType(v, ListView).CollectionSource.List.Cast(Of ModelNavigation)().Where(Function(n) n.Name = "Support").ToList()),
                              Function(app, name) ItemShown(app, name, "Support"))
    End Sub

    ''' <summary>Logs the user on and tells whether the Contacts list offers the e-mail queue action.</summary>
    Private Shared Function ActionShown(ByVal app As XafApplication, ByVal userName As String) As Boolean
        LogOn(app, userName)
        Using window = app.CreateWindow(TemplateContext.View, Nothing, False)
            window.SetView(app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(Contacts), True))
            ' Active is read on the action for the newly logged-on user, so it reflects that
            ' user's role.
            Return window.GetController(Of ContactsVC)().Actions("aCreateEmailSendQueue").Active
        End Using
    End Function

    <Fact>
    Public Sub RoleActionDisableHidesTheActionFromTheRolesUserAndEnableShowsItAgain()
        ' The pick callback selects the ModelActions row of the e-mail queue action, the action
        ' that ActionShown checks.
        RoleDisableThenEnable("aRoleActionDisable", "aRoleActionEnable", Sub(v) CType(v, ListView).SetSelection(CType(v, ListView).CollectionSource.List.Cast(Of ModelActions)().Where(Function(a) a.Action_ID = "aCreateEmailSendQueue").ToList()),
                              AddressOf ActionShown)
    End Sub

    ''' <summary>Logs the user on and tells whether the Business Directory's tree shows the entry after Refresh.</summary>
    Private Shared Function EntryShown(ByVal app As XafApplication, ByVal userName As String, ByVal name As String) As Boolean
        LogOn(app, userName)
        Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(BusinessDirectory), True)
        Show(app, list)
        ' the list as it first shows, no Refresh
        DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)).CreateControl()
        ' Single expects exactly one TreeView inside the editor's TreeList control and throws when
        ' there is none or more than one.
        Dim tree = CType(list.Editor, DevExpress.ExpressApp.TreeListEditors.Win.TreeListEditor).TreeList.Controls.OfType(Of System.Windows.Forms.TreeView)().Single()
        ' An entry counts as shown when a node's text equals its name, which was set as its
        ' ShortName.
        Return tree.Nodes.Cast(Of System.Windows.Forms.TreeNode)().Any(Function(n) n.Text = name)
    End Function

    <Fact>
    Public Sub DirectoryEntryDisabledForARoleIsHiddenFromItsUserAndEnableShowsItAgain()
        DirectoryEntryDisabledThenEnabled(0)
    End Sub

    <Fact>
    Public Sub DirectoryEntryDisabledTwiceForARoleIsShownAgainAfterOneEnable()
        ' One earlier disable followed by the pair's own disable means the entry is disabled twice
        ' for the role; a single enable must still bring it back.
        DirectoryEntryDisabledThenEnabled(1)
    End Sub

    ''' <summary>A new entry disabled for a new user's role (earlier: that many times before), then enabled once.</summary>
    Private Shared Sub DirectoryEntryDisabledThenEnabled(ByVal earlier As Integer)
        Dim name As String = NewName()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' Role, user and entry all carry the same name, so EntryShown(app, name, name) logs on
            ' as that user and looks for that entry.
            RoleOfNewUser(os, name)
            Dim entry = os.CreateObject(Of BusinessDirectory)()
            entry.ShortName = name
            os.CommitChanges()
            ' In the disable and enable popups the role is chosen by name from the popup's list of
            ' roles.
            Dim pick As Action(Of View) = Sub(v) CType(v, ListView).SetSelection(CType(v, ListView).CollectionSource.List.Cast(Of Role)().Where(Function(r) r.Name = name).ToList())
            ' With earlier = 1 this runs once, with 0 not at all.
            For i = 1 To earlier
                ShowSelected(app, window, GetType(BusinessDirectory), {entry})
                Assert.True(AcceptPopup(Of BusinessDirectory_VC)(app, window, "aBusinessDirectory_SetRoleDisabled", pick))
            Next
            DisableThenEnable(Of BusinessDirectory_VC)(app, window, entry, "aBusinessDirectory_SetRoleDisabled", "aBusinessDirectory_SetRoleEnabled", pick, Function() EntryShown(app, name, name))
        End Using
    End Sub

    <Fact>
    Public Sub ZoomShowsTheDirectorysEntriesInAWindowOfTheirOwnAndFromAnEntrysFormAnEmptyOne()
        Dim name As String = NewName()
        Using app = LoggedOnApplication()
            Dim shown As ListView = Nothing
            ' The handler keeps the latest view the strategy shows, so shown holds what each zoom
            ' opened; the second zoom overwrites the first.
            app.ShowViewStrategy = New ShowViewStrategyBase(app)
            AddHandler app.ShowViewStrategy.ViewShowing, Sub(s, e) shown = CType(e.ShowViewParameters.CreatedView, ListView)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim entry = os.CreateObject(Of BusinessDirectory)()
            entry.ShortName = name
            os.CommitChanges()
            ' Shows the given view and returns its zoom action, so the same code serves the list
            ' view and the detail view.
            Dim zoom As Func(Of View, SimpleAction) = Function(v) CType(Show(app, v).GetController(Of AlroNix.Module.Controllers.ZoomListViewVC)().Actions("aZoomListView"), SimpleAction)
            zoom(app.CreateListView(os, GetType(BusinessDirectory), True)).DoExecute()
            ' Zooming from the list opens the zoom list view holding the directory's entries, the
            ' newly committed one among them.
            Assert.Equal("BusinessDirectory_ListView_Zoom", shown.Id)
            Assert.Contains(name, shown.CollectionSource.List.Cast(Of BusinessDirectory)().Select(Function(b) b.ShortName))
            ' an entry's own form has no list to copy: the zoom opens empty
            zoom(app.CreateDetailView(os, entry)).DoExecute()
            Assert.Empty(shown.CollectionSource.List)
        End Using
    End Sub

    <Fact>
    Public Sub QueuedMailsOfAnHTMLTemplateAreSentToTheMailServer()
        Dim name As String = NewName()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), name)
        ' The mail server runs on a background thread, so it cannot keep the test process alive,
        ' and writes every message it receives as an .eml file into a new temp folder; WaitForPort
        ' holds back the sending until port 2527 is listening.
        Dim server As New Threading.Thread(Sub() SmtpService.Program.Main({folder, "2527"}))
        server.IsBackground = True
        server.Start()
        TestDatabase.WaitForPort(2527)
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The settings record is the first one found (criteria 1=1); these values point the
            ' sending at the local server, and Email_SupportAdmin is the From address checked at
            ' the end.
            Dim settings = os.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
            settings.SMTPHost = "127.0.0.1"
            settings.SMTPPort = 2527
            settings.SMTPUserName = "alronix"
            settings.SMTPPassword = "pw"
            settings.EnableSsl = False
            settings.Email_SupportAdmin = "office@alronix.example"
            Dim template = os.CreateObject(Of HTMLMailTemplate)()
            template.ShortName = name
            ' The template is put in the ready state, and its body has placeholders that the final
            ' check expects filled, for example Dear Anna followed by the last name.
            template.HTMLMailTemplateState = eHTMLMailTemplateState.eReady
            template.HTMLBody = "<p>Dear {FirstName} {LastName},</p>"
            Dim parameters = os.CreateObject(Of EMailSendQueueParameters)()
            parameters.ShortName = name
            parameters.NumberGenerator = os.CreateObject(Of NumberGenerator)()
            parameters.NumberGenerator.ShortName = name
            ' the third contact has no e-mail address: its row keeps the error, the others are sent
            Dim contacts = {"Anna", "Bela", "Cili"}.Select(Function(first)
                                                                Dim c = os.CreateObject(Of Contacts)()
                                                                c.FirstName = first
                                                                c.LastName = name
                                                                If first <> "Cili" Then c.Email = first & "@" & name & ".example"
                                                                Return c
                                                            End Function).ToList()
            os.CommitChanges()
            ShowSelected(app, window, GetType(Contacts), contacts)
            Assert.True(AcceptPopup(Of ContactsVC)(app, window, "aCreateEmailSendQueue",
                Sub(v)
                    ' The popup works in its own object space, so the parameters and the template
                    ' are fetched or selected there rather than used directly from os.
                    Dim popup = CType(v.CurrentObject, Contact_EmailSendQueue_PopUp)
                    popup.EMailSendQueueParameters = v.ObjectSpace.GetObject(parameters)
                    Dim templates = CType(CType(v, DetailView).FindItem("HTMLMailTemplate"), ListPropertyEditor).ListView
                    templates.SetSelection(templates.CollectionSource.List.Cast(Of HTMLMailTemplate)().Where(Function(x) x.ShortName = name).ToList())
                End Sub))
            ' The header is found by the parameters' name and must hold one row for each of the
            ' three selected contacts, the one without an address included.
            Dim queue = os.FindObject(Of EMailSendQueueHeader)(CriteriaOperator.Parse("ShortName = ?", name))
            Assert.Equal(3, queue.EMailSendQueueRows.Count)
            ShowSelected(app, window, GetType(EMailSendQueueHeader), {queue})
            CType(window.GetController(Of EMailSendQueueVC)().Actions("aEMailSendQueue_Send"), SimpleAction).DoExecute()
        End Using
        ' A new application and object space read the queue back from the database rather than
        ' from objects cached by the first object space.
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim queue = os.FindObject(Of EMailSendQueueHeader)(CriteriaOperator.Parse("ShortName = ?", name))
            Assert.True(queue.IsExecuted)
            ' The row without a recipient address keeps an exception message, while the header as
            ' a whole is marked as executed.
            Assert.NotEmpty(queue.EMailSendQueueRows.Single(Function(r) String.IsNullOrEmpty(r.EMailTo)).ExceptionMessage)
        End Using
        Dim mails = IO.Directory.GetFiles(folder, "*.eml").Select(Function(f) IO.File.ReadAllText(f)).ToList()
        ' Only Anna and Bela have addresses, so exactly two files arrive; Anna's is checked for
        ' recipient, sender and the filled greeting.
        Assert.Equal(2, mails.Count)
        Assert.Contains(mails, Function(m) m.Contains("To: Anna@" & name & ".example") AndAlso m.Contains("From: office@alronix.example") AndAlso m.Contains("Dear Anna " & name))
    End Sub

    <Fact>
    Public Sub ChangedRecordShowsItsAuditTrail()
        Dim name As String = NewName()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim text = os.CreateObject(Of HTMLMailTemplate)()
            text.ShortName = name
            ' Two commits make two audit entries: the first records the creation and the second
            ' the ShortName change from name to name-2.
            os.CommitChanges()
            text.ShortName = name & "-2"
            os.CommitChanges()
            Dim detail = app.CreateDetailView(os, text, True)
            window.SetView(detail)
            Dim action = window.GetController(Of AuditTrailVC)().Actions("aGetAuditTrail")
            Dim shown As ListView = Nothing
            ' The Executed handler keeps the list view the action opens, so its audit rows can be
            ' read.
            AddHandler action.Executed, Sub(s, e) shown = CType(e.ShowViewParameters.CreatedView, ListView)
            CType(action, SimpleAction).DoExecute()
            Dim items = shown.CollectionSource.List.Cast(Of AuditDataItemPersistent)().ToList()
            ' SysAdmin is the user that LoggedOnApplication() logs on with when no name is given.
            Assert.Contains(items, Function(i) i.OperationType = "ObjectCreated" AndAlso i.UserName = "SysAdmin")
            Assert.Contains(items, Function(i) i.OperationType = "ObjectChanged" AndAlso i.PropertyName = "ShortName" AndAlso i.OldValue = name AndAlso i.NewValue = name & "-2")
        End Using
    End Sub

    <Fact>
    Public Sub CentralListViewLayoutIsSavedForEveryoneAndReset()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim model = app.Model.Views("Contacts_ListView")
            ' Marking the model node as central makes CentralListViewVC store the layout for all
            ' users.
            CType(model, IModelListViewExtender).IsCentralListView = True
            ' The first column with an Index of 0 or more, that is one shown in the list.
            Dim column = CType(model, DevExpress.ExpressApp.Model.IModelListView).Columns.First(Function(c) c.Index >= 0)
            ' Opens a new Contacts list in the window and builds its control, so the controller
            ' acts on a live grid.
            Dim opened As Func(Of ListView) = Function()
                                                   Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(Contacts), True)
                                                   window.SetView(list)
                                                   DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, Nothing)
                                                   Return list
                                               End Function
            column.Width = 321 ' the administrator widens a column and saves the layout
            opened()
            CType(window.GetController(Of AlroNix.Module.Win.CentralListViewVC)().Actions("aSaveCentralListViewSettings"), SimpleAction).DoExecute()
            ' The width is changed after saving, so only the stored layout can bring back 321 when
            ' the list is opened again.
            column.Width = 50
            opened()
            Assert.Equal(321, column.Width) ' the stored layout is applied when the list opens
            CType(window.GetController(Of AlroNix.Module.Win.CentralListViewVC)().Actions("aResetCentralListViewSettings"), SimpleAction).DoExecute()
            Using os = TestDatabase.NewObjectSpace(app)
                ' After the reset no stored layout record with the Contacts_ListView id is left in
                ' the database.
                Assert.Null(os.FindObject(Of ModelListView)(CriteriaOperator.Parse("Id = 'Contacts_ListView'")))
            End Using
        End Using
    End Sub

    ''' <summary>A new user of the ListViewModelManager role (password "pw").</summary>
    Private Shared Function NewModelManager() As String
        Dim name As String = NewName()
        ' Created through a SysAdmin application and committed, so LoggedOnApplication(name) can
        ' log on as this user afterwards.
        Using app = LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim user = os.CreateObject(Of User)()
            user.UserName = name
            user.SetPassword("pw")
            user.Roles.Add(os.FindObject(Of Role)(CriteriaOperator.Parse("Name = 'ListViewModelManager'")))
            os.CommitChanges()
        End Using
        Return name
    End Function

    ''' <summary>The ShortName column of the currencies list shown in the window.</summary>
    Private Shared Function CurrencyColumn(ByVal app As XafApplication, ByVal window As Window) As DevExpress.XtraGrid.Columns.GridColumn
        Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(CurrencyName), True)
        window.SetView(list)
        ' The view control is created so the grid and its columns exist; each call opens a new
        ' CurrencyName list.
        DevExpress.ExpressApp.Win.WinViews.CreateViewControl(list, Nothing)
        Return CType(list.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).GridView.Columns("ShortName")
    End Function

    <Fact>
    Public Sub ListViewModelManagerStoresAListsColumnsInTheChosenModelFileShownAtTheNextLogon()
        Dim name As String = NewModelManager()
        Dim file As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Model.xafml") ' the program's model file
        ' The program's model file is kept and written back in Finally, so other tests find it
        ' unchanged even if this one fails.
        Dim kept As String = IO.File.ReadAllText(file)
        Try
            Using app = LoggedOnApplication(name), window = app.CreateWindow(TemplateContext.View, Nothing, False)
                CurrencyColumn(app, window).Width = 321 ' the manager widens a column of the list and stores it in the model file
                ' The popup is pointed at the program's model file, so the widened width is
                ' written there rather than into a user's own store.
                Assert.True(AcceptPopup(Of AlroNix.Module.Win.ListViewModelManagerVC)(app, window, "aManageListViewModel", Sub(v) CType(v.CurrentObject, AlroNix.Module.Win.ListViewCustomization).XMLFileName = file))
            End Using
            Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
                ' SysAdmin logs on in a new application and sees the manager's 321, so the width
                ' came from the shared file.
                Assert.Equal(321, CurrencyColumn(app, window).Width)
            End Using
        Finally
            IO.File.WriteAllText(file, kept)
        End Try
    End Sub

    <Fact>
    Public Sub ListViewModelManagerStoresAListsColumnsInTheModelOfAUserWhoseModelHasNoViewsYet()
        Dim name As String = NewModelManager()
        Dim target As String = NewName()
        Using app = LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim store = os.CreateObject(Of XmlStore)() ' the user's own model, in the database, holds nothing of views yet
            store.User = os.CreateObject(Of XmlUser)()
            store.User.User = os.CreateObject(Of User)()
            store.User.User.UserName = target
            store.User.User.SetPassword("pw")
            ' The target's model holds only an empty Application element, with no Views node for
            ' the manager's change to join.
            store.XmlData = "<Application />"
            os.CommitChanges()
        End Using
        Using app = LoggedOnApplication(name), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            CurrencyColumn(app, window).Width = 321 ' the manager widens a column and stores it in that user's model
            Assert.True(AcceptPopup(Of AlroNix.Module.Win.ListViewModelManagerVC)(app, window, "aManageListViewModel", Sub(v)
                                                                                                                     Dim c = CType(v.CurrentObject, AlroNix.Module.Win.ListViewCustomization)
                                                                                                                     ' In user mode the popup writes into the chosen
                                                                                                                     ' user's stored model in the test database; the user
                                                                                                                     ' is fetched in the popup's own object space.
                                                                                                                     c.eEditMode = AlroNix.Module.Win.eEditMode.eUserXML
                                                                                                                     c.SQLType = eSQLType.MySQL
                                                                                                                     c.SQLServer = "127.0.0.1" : c.SQLUser = "root" : c.SQLPassword = "" : c.SQLDatabase = "alronix_test" ' the test database
                                                                                                                     c.User = v.ObjectSpace.FindObject(Of User)(CriteriaOperator.Parse("UserName = ?", target))
                                                                                                                 End Sub))
        End Using
        Using app = LoggedOnApplication(target), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' The target logs on and gets the 321 width back, read at logon through UserStore from
            ' the store the manager wrote.
            Assert.Equal(321, CurrencyColumn(app, window).Width)
        End Using
    End Sub

    <Fact>
    Public Sub ListViewModelManagerInUserModeTellsWhenNoUserOrNoStoredModelOfTheUserIsThere()
        Dim name As String = NewModelManager()
        ' Made by NewModelManager but never logged on, so no model of this user is stored.
        Dim target As String = NewModelManager() ' never logged on, so no model of the user is stored
        Using app = LoggedOnApplication(name), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            CurrencyColumn(app, window)
            ' Only messages raised after this count are compared at the end.
            Dim messages = TestDatabase.Dialogs.Messages.Count
            ' First pass: no user chosen; second pass: a user without a stored model. Each must
            ' raise one message, in that order.
            For Each chosen In {Nothing, target}
                Dim action = CType(window.GetController(Of AlroNix.Module.Win.ListViewModelManagerVC)().Actions("aManageListViewModel"), PopupWindowShowAction)
                Dim dialog As New DevExpress.ExpressApp.SystemModule.DialogController()
                Dim popup = app.CreateWindow(TemplateContext.PopupWindow, {dialog}, False)
                ' The popup is assembled by hand from the action's own popup view, with a
                ' DialogController whose OK calls the action's Accept.
                popup.SetView(action.GetPopupWindowParams().View)
                Dim c = CType(popup.View.CurrentObject, AlroNix.Module.Win.ListViewCustomization)
                c.eEditMode = AlroNix.Module.Win.eEditMode.eUserXML
                c.SQLType = eSQLType.MySQL
                c.SQLServer = "127.0.0.1" : c.SQLUser = "root" : c.SQLPassword = "" : c.SQLDatabase = "alronix_test"
                c.User = If(chosen Is Nothing, Nothing, popup.View.ObjectSpace.FindObject(Of User)(CriteriaOperator.Parse("UserName = ?", chosen)))
                AddHandler dialog.AcceptAction.Execute, Sub(s, e) action.Accept(popup, dialog)
                dialog.AcceptAction.DoExecute() ' OK of the popup
            Next
            Assert.Equal({"Nincs kiválasztva felhasználó!", "A kiválasztott felhasználónak nincs tárolt beállítása!"}, TestDatabase.Dialogs.Messages.Skip(messages))
        End Using
    End Sub

    <Fact>
    Public Sub AColumnTheUserWidensInAListOfTheMainWindowComesBackAtTheUsersNextLogon()
        Dim name As String = NewModelManager()
        Using app = LoggedOnApplication(name), window As New Window(app, TemplateContext.ApplicationWindow, True), form As New DevExpress.ExpressApp.Win.MainForm(app, window)
            form.Show()
            CurrencyColumn(app, window).Width = 234
            ' Closing the main form closes the list with it and stores the user's model;
            ' SaveModelChanges follows.
            form.Close() ' the list closes with the main window, whose closing stores the user's model (UserStore)
            app.SaveModelChanges()
        End Using
        Using app = LoggedOnApplication(name), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' A new logon as the same user shows the 234 width kept from the closed session.
            Assert.Equal(234, CurrencyColumn(app, window).Width)
        End Using
    End Sub

    <Fact>
    Public Sub CustomRoleEditorLoadsARolesObjectPermissionsIntoTheMatrix()
        Dim name As String = NewName()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The role allows Read and Navigate on Contacts but grants no Write.
            NewRole(os, name).AddPermission(New ObjectAccessPermission(GetType(Contacts), ObjectAccess.Read Or ObjectAccess.Navigate))
            os.CommitChanges()
            window.SetView(app.CreateListView(TestDatabase.NewObjectSpace(app), "PermissionMatrix_ListView", True))
            CType(window.GetController(Of AlroNix.Module.Win.CustomRoleEditorVC)().Actions("aCustomRoleLoad"), SimpleAction).DoExecute()
            Dim row = TestDatabase.NewObjectSpace(app).FindObject(Of AlroNix.Module.Win.PermissionMatrix)(CriteriaOperator.Parse("Role.Name = ?", name))
            ' Loading makes a matrix row for the role's Contacts permission: Navigate shows Allow
            ' and Write, never granted, stays NotSet.
            Assert.Equal("Contacts", row.ObjectType)
            Assert.Equal(AlroNix.Module.Win.ePermissionType.Allow, row.IsNavigate)
            Assert.Equal(AlroNix.Module.Win.ePermissionType.NotSet, row.IsWrite)
        End Using
    End Sub

    <Fact>
    Public Sub CustomRoleGroupSetUpStoresTheRightsOfTheSelectedMatrixRows()
        Dim name As String = NewName()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            NewRole(os, name).AddPermission(New ObjectAccessPermission(GetType(Contacts), ObjectAccess.Read))
            os.CommitChanges()
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), "PermissionMatrix_ListView", True)
            window.SetView(list)
            CType(window.GetController(Of AlroNix.Module.Win.CustomRoleEditorVC)().Actions("aCustomRoleLoad"), SimpleAction).DoExecute()
            ' The role's matrix row is selected so the group set-up applies only to it.
            list.SetSelection({list.ObjectSpace.FindObject(Of AlroNix.Module.Win.PermissionMatrix)(CriteriaOperator.Parse("Role.Name = ?", name))})
            ' Write allowed in the group set-up popup for the selected row
            Assert.True(TestDatabase.AcceptPopup(Of AlroNix.Module.Win.CustomRoleEditorVC)(app, window, "aCustomRoleGroupSetUp", Sub(v) CType(v.CurrentObject, AlroNix.Module.Win.CustomRoleGroupSetUpPopUp).IsWrite = AlroNix.Module.Win.ePermissionType.Allow))
            ' A fresh object space shows that Allow for Write was stored, not just set on the
            ' popup's object.
            Dim row = TestDatabase.NewObjectSpace(app).FindObject(Of AlroNix.Module.Win.PermissionMatrix)(CriteriaOperator.Parse("Role.Name = ?", name))
            Assert.Equal(AlroNix.Module.Win.ePermissionType.Allow, row.IsWrite)
        End Using
    End Sub
End Class
