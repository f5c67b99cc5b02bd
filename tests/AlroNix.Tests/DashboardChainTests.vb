' Tests the dashboard feature end to end, from the Windows controllers to the support web site.
' Each test makes its own rows, tagged with a random six-character string, and a MySQL login that
' may only read the test schema. It then stores the layout template, filled with that tag, as the
' file of a directory entry or an installation document. The two Open overloads run an action by
' its id and place the view it creates in a new window with a real WinForms control, so Cells can
' walk the controls and collect grid rows. The web test commits everything first, then drives the
' site over HTTP with one cookie container, so logon, navigation and the action share one session.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports View = DevExpress.ExpressApp.View
Imports AlroNix.Module
Imports AlroNix.Module.Win
Imports Xunit

''' <summary>
''' A Business Directory dashboard (its XML layout with an SQL data source on the program's own
''' database) opened in the viewer and the designer through the program's controllers; the
''' designer's save stores the layout back in the entry's file; an installation document's dashboard
''' on the support site's viewer page.
''' </summary>
Public Class DashboardChainTests
    ''' <summary>
    ''' Answers the file dialog that the designer's open item raises, by being handed the path to
    ''' pick.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    ''' <summary>
    ''' String.Format template in which {0} fills both the title and the LIKE pattern 'D{0}%'. With
    ''' tag "ab12cd" the query reads only units whose ShortName starts with "Dab12cd", which are
    ''' exactly the two rows NewUnits makes for that tag, so other data in the database cannot
    ''' change the result. The connection gives only a name and a provider; each test sets the
    ''' server, database and login on the record that owns the file.
    ''' </summary>
    Private Const Layout As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><Dashboard><Title Text=""{0}"" /><DataSources>" &
        "<SqlDataSource ComponentName=""dashboardSqlDataSource1""><Name>Units</Name><Connection Name=""alronix"" ProviderKey=""MySql"" />" &
        "<Query Type=""CustomSqlQuery"" Name=""Query""><Sql>select ShortName, ShortName_Gb from Units where ShortName like 'D{0}%' order by ShortName</Sql></Query></SqlDataSource>" &
        "</DataSources><Items><Grid ComponentName=""gridDashboardItem1"" Name=""Units"" DataSource=""dashboardSqlDataSource1"" DataMember=""Query"">" &
        "<DataItems><Dimension DataMember=""ShortName"" DefaultId=""DataItem0"" /><Dimension DataMember=""ShortName_Gb"" DefaultId=""DataItem1"" /></DataItems>" &
        "</Grid></Items></Dashboard>"

    ''' <summary>Runs the action of the window's controllers in the view; returns the view it shows, its control made as the window makes it.</summary>
    Private Shared Function Open(ByVal app As XafApplication, ByVal view As View, ByVal id As String) As Window
        ' A window is needed because the second overload finds the action among the window's
        ' controllers, which are created for the view set on it.
        Dim window = app.CreateWindow(TemplateContext.View, Nothing, False)
        window.SetView(view)
        Return Open(app, window, id)
    End Function

    Private Shared Function Open(ByVal app As XafApplication, ByVal window As Window, ByVal id As String) As Window
        ' Searches the actions of every controller in the window and takes the first whose Id
        ' matches. First throws InvalidOperationException when no controller offers that id, and
        ' the cast expects a SimpleAction.
        Dim action = CType(window.Controllers.Cast(Of Controller)().SelectMany(Function(c) c.Actions).First(Function(a) a.Id = id), SimpleAction)
        Dim shown As View = Nothing
        ' Captures the view the action puts into ShowViewParameters; shown stays Nothing when the
        ' action shows nothing.
        AddHandler action.Executed, Sub(s, e) shown = e.ShowViewParameters.CreatedView
        action.DoExecute()
        If shown Is Nothing Then Return Nothing
        ' The created view gets a window of its own, and its control is then built through the
        ' application's WinShowViewStrategy. This gives view items such as DashboardViewer a live
        ' Control to inspect without showing a form.
        Dim target = app.CreateWindow(TemplateContext.View, Nothing, False)
        target.SetView(shown)
        DevExpress.ExpressApp.Win.WinViews.CreateViewControl(shown, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
        Return target
    End Function

    ''' <summary>
    ''' Depth-first walk of the control tree. Each DataGridView row becomes its cell values joined
    ''' with "|", and Convert.ToString turns Nothing into an empty string. For example, the cells
    ''' "Dab12cda" and "Dab12cda gb" give "Dab12cda|Dab12cda gb". Other controls add rows only
    ''' through their children.
    ''' </summary>
    Private Shared Function Cells(ByVal control As Control) As List(Of String)
        Dim found As New List(Of String)
        If TypeOf control Is DataGridView Then
            For Each row As DataGridViewRow In CType(control, DataGridView).Rows
                found.Add(String.Join("|", row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value))))
            Next
        End If
        For Each child As Control In control.Controls
            found.AddRange(Cells(child))
        Next
        Return found
    End Function

    ''' <summary>The two units the layout's query of the tag reads, and the database user the dashboard reads them as (its entry keeps the name and password).</summary>
    Private Shared Sub NewUnits(ByVal os As XPObjectSpace, ByVal tag As String)
        ' MySQL matches accounts by host as well as name, so the login is created for both
        ' localhost and 127.0.0.1. IF NOT EXISTS lets later runs reuse the account, and only
        ' SELECT on alronix_test is granted.
        For Each host In {"localhost", "127.0.0.1"}
            os.Session.ExecuteNonQuery("CREATE USER IF NOT EXISTS 'dashboard'@'" & host & "' IDENTIFIED BY 'dashboard'")
            os.Session.ExecuteNonQuery("GRANT SELECT ON alronix_test.* TO 'dashboard'@'" & host & "'")
        Next
        ' Names end in "a" and "b", so ordering by ShortName lists them in that order. Nothing is
        ' committed here; the caller commits.
        For Each name In {"D" & tag & "a", "D" & tag & "b"}
            Dim u = os.CreateObject(Of Units)()
            u.ShortName = name
            u.ShortName_Gb = name & " gb"
        Next
    End Sub

    <Fact>
    Public Sub DashboardOpensInViewerAndDesignerAndSavesItsLayout()
        Using app = TestDatabase.UpdatedApplication()
            ' First six hex characters of a new GUID in "N" form; these make every name in this
            ' run unique.
            Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim os = TestDatabase.NewObjectSpace(app)
            NewUnits(os, tag)
            Dim entry = os.CreateObject(Of BusinessDirectory)()
            entry.IsDashBoard = True
            entry.SQLType = eSQLType.MySQL
            entry.DashBoard_Server = "127.0.0.1"
            entry.DashBoard_Database = "alronix_test"
            entry.DashBoard_UserName = "dashboard"
            entry.DashBoard_Password = "dashboard"
            entry.FileData = os.CreateObject(Of FileData)()
            entry.FileData.LoadFromStream("Orders.xml", New MemoryStream(Encoding.UTF8.GetBytes(String.Format(Layout, tag))))
            ' The dashboard reads through its own MySQL login, not through this object space, so
            ' the units must be committed before it can see them.
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(BusinessDirectory), True)
            ' The dashboard actions act on the list's selection.
            list.SetSelection({entry})
            ' the viewer shows the rows its data source reads from the database
            Dim viewer = CType(Open(app, list, "aBusinessDirectory_OpenDashboardWithViewer").View, DetailView)
            ' Two rows in ShortName order, each made of ShortName and ShortName_Gb.
            Assert.Equal({"D" & tag & "a|D" & tag & "a gb", "D" & tag & "b|D" & tag & "b gb"}, Cells(CType(viewer.FindItem("DashboardViewer").Control, Control)))
            ' the designer shows them too; its save stores the layout (with a changed title) back in the entry's file
            Dim designer = Open(app, list, "aBusinessDirectory_OpenDashboardWithDesigner")
            Dim control = CType(CType(designer.View, DetailView).FindItem("DashboardDesigner").Control, DashboardDesignerUserControl)
            ' The designer's grid is checked only by its row count, two.
            Assert.Equal(2, Cells(control).Count)
            ' Changing the title through the designer's Dashboard object gives the save a visible
            ' mark to look for in the stored XML.
            control.Controls.OfType(Of DevExpress.DashboardWin.DashboardDesigner)().Single().Dashboard.Title = "Orders " & tag
            ' The save runs in the designer's own window; the window it returns is not used.
            Open(app, designer, "aDashboard_SaveDashDesForBusinessDirectory")
            ' A new object space reads the entry back from the database instead of the cached
            ' object, so the assertion sees what the save committed.
            Using check = TestDatabase.NewObjectSpace(app)
                Dim stored As New MemoryStream()
                check.GetObjectByKey(Of BusinessDirectory)(entry.Oid).FileData.SaveToStream(stored)
                Assert.Contains("Orders " & tag, Encoding.UTF8.GetString(stored.ToArray()))
            End Using
        End Using
    End Sub

    ''' <summary>A new dashboard: the designer's file-open item loads a layout file; its save makes a new dashboard entry holding the layout, its file named after the data source.</summary>
    <Fact>
    Public Sub NewDashboardFromALayoutFileIsSavedInANewEntry()
        Using app = TestDatabase.UpdatedApplication()
            Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
            ' The layout file is written to the temp folder under a tagged name.
            Dim file = Path.Combine(Path.GetTempPath(), "layout" & tag & ".xml")
            IO.File.WriteAllText(file, String.Format(Layout, tag))
            ' No entry is selected, so the action opens a designer with no dashboard loaded.
            Dim designer = Open(app, app.CreateListView(TestDatabase.NewObjectSpace(app), GetType(BusinessDirectory), True), "aBusinessDirectory_NewDashboard")
            Dim control = CType(CType(designer.View, DetailView).FindItem("DashboardDesigner").Control, Control)
            ' Scans the ToolStrips inside the bar dock controls for an item whose Tag is a
            ' FileOpenBarItem; First throws if there is none.
            Dim fileOpen = control.Controls.OfType(Of DevExpress.XtraBars.BarDockControl)().SelectMany(Function(d) d.Controls.OfType(Of ToolStrip)()).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)()).First(Function(i) TypeOf i.Tag Is DevExpress.DashboardWin.Bars.FileOpenBarItem)
            ' The click runs inside PickingFile so the open dialog receives the layout path.
            dialogs.PickingFile(file, AddressOf fileOpen.PerformClick)
            ' The save returns a window whose current object is the newly created entry.
            Dim entry = CType(Open(app, designer, "aDashboard_SaveDashDesForBusinessDirectory").View.CurrentObject, BusinessDirectory)
            Assert.True(entry.IsDashBoard)
            ' "Units.xml" comes from the data source's Name, "Units", in the layout, not from the
            ' temp file's name.
            Assert.Equal("Units.xml", entry.FileData.FileName)
            Dim stored As New MemoryStream()
            entry.FileData.SaveToStream(stored)
            ' The tagged query text shows that the stored layout is the file that was loaded.
            Assert.Contains("like 'D" & tag & "%'", Encoding.UTF8.GetString(stored.ToArray()))
        End Using
    End Sub

    ''' <summary>A customer's contact opens on the support site the dashboard of an installation document handed over to the customer: the viewer page shows its grid's rows.</summary>
    <Fact>
    Public Sub InstallationDocumentsDashboardShowsItsRowsOnTheSupportSite()
        ' The tag here also goes into the user name and the number-generator prefixes.
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim doc As InstallationDocumentations
        ' Everything is committed and the object space disposed before the site starts; doc is
        ' declared outside the Using so its Oid can still be read later.
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            NewUnits(os, tag)
            Dim user = os.CreateObject(Of User)()
            user.UserName = "dash" & tag
            user.SetPassword("pw")
            Dim contact = os.CreateObject(Of Contacts)()
            contact.User = user
            ' The contact's customer is also the header's customer, which links the logged-on user
            ' to the document.
            contact.Customers = os.CreateObject(Of Customers)()
            Dim header = os.CreateObject(Of TakeoverProtocolHeader)()
            header.TakeoverProtocolType = os.CreateObject(Of TakeoverProtocolType)()
            header.TakeoverProtocolType.NumberGenerator = StockChainTests.NewGenerator(os, "H" & tag)
            header.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            header.Customers = contact.Customers
            header.IsEditable = False
            Dim row = os.CreateObject(Of TakeoverProtocolRows)()
            row.TakeoverProtocolHeader = header
            row.Installation = os.CreateObject(Of Installation)()
            row.Installation.InstallationType = os.CreateObject(Of InstallationType)()
            row.Installation.InstallationType.NumberGenerator = StockChainTests.NewGenerator(os, "I" & tag)
            ' Both ends of the installation-to-row link are set.
            row.Installation.TakeoverProtocolRows = row
            doc = os.CreateObject(Of InstallationDocumentations)()
            doc.Installation = row.Installation
            doc.IsDashboard = True
            doc.XML_SqlType = eSQLType.MySQL
            doc.XML_ServerName = "127.0.0.1"
            doc.XML_DatabaseName = "alronix_test"
            doc.XML_UserName = "dashboard"
            doc.XML_Password = "dashboard"
            doc.File = os.CreateObject(Of FileData)()
            doc.File.LoadFromStream("Units" & tag & ".xml", New MemoryStream(Encoding.UTF8.GetBytes(String.Format(Layout, tag))))
            os.CommitChanges()
        End Using
        ' Serves the support site on port 8088 and passes its start URL to the callback.
        WebTests.Serve("001_part", "AlroNix.Support.Web.dll", 8088,
              Sub(url)
                  Dim cookies As New Net.CookieContainer()
                  ' The first request opens the session and fills the cookie container.
                  WebTests.Request(url, cookies)
                  ' Posts the logon form fields for the tagged user.
                  WebTests.Request(url, cookies, "do=logon&p_UserName=dash" & tag & "&p_Password=pw")
                  WebTests.Request(url & "?do=nav&item=Installation_InstallationDocumentations_ListView_Support", cookies)
                  ' The action does not return the dashboard itself, only a script that opens the
                  ' viewer page; sel carries the document's Oid.
                  Assert.Contains("window.open('Controls/DashboardViewer.aspx')", WebTests.Request(url, cookies, "do=action&id=aInstallationDocumentations_OpenDashboardWithViewer&sel=" & doc.Oid.ToString()))
                  ' The viewer page's address is derived by replacing Default.aspx in the start
                  ' URL.
                  Dim page = WebTests.Request(url.Replace("Default.aspx", "Controls/DashboardViewer.aspx"), cookies)
                  ' The grid's rows appear as HTML table rows in ShortName order.
                  Assert.Contains("<tr><td>D" & tag & "a</td><td>D" & tag & "a gb</td></tr><tr><td>D" & tag & "b</td><td>D" & tag & "b gb</td></tr>", page)
              End Sub)
    End Sub
End Class
