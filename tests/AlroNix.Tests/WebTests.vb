' Runs the web sites end to end with their own host. Each test seeds the test database through an
' object space first. Serve then stages a copied site in a fresh temp folder, points its
' connection at the test database, updates that database with the DBUpdater stub on the site's
' assembly, and starts the WebHost stub under mono on a loopback port. The check gets the
' Default.aspx address while the host runs, and the host is killed afterwards even if an assertion
' throws. Request is the only HTTP helper, and one CookieContainer carries a session, so logon,
' navigation and actions must share it and run in order.
Imports System.IO
Imports System.Net

''' <summary>
''' The two web sites as their host serves them: the support site (001) refuses a user without a
''' customer (SysAdmin has no contact) with the application's message and the logon page again; the
''' subcontractor site (004) keeps only a contact of a customer registered as subcontractor.
''' </summary>
Public Class WebTests
    ''' <summary>
    ''' Walks up from the test binaries' folder until it finds the directory holding AlroNix.sln;
    ''' site parts and stubs are resolved from there.
    ''' </summary>
    Private Shared Function RepositoryRoot() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(d.FullName, "AlroNix.sln"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    ''' <summary>
    ''' Starts the executable under mono with its quoted path followed by args, and blocks until it
    ''' exits; the exit code is not inspected.
    ''' </summary>
    Private Shared Sub Run(ByVal exe As String, ByVal args As String)
        Using p = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' With form Nothing this is a GET; otherwise the form is sent as a URL-encoded POST body, and
    ''' the writer is closed before GetResponse. Proxy is cleared so loopback calls go direct, and
    ''' the 120000 ms timeout is two minutes. The whole body is returned as text; a failing status
    ''' makes GetResponse throw, which fails the test.
    ''' </summary>
    Friend Shared Function Request(ByVal url As String, ByVal cookies As CookieContainer, Optional ByVal form As String = Nothing) As String
        Dim r = CType(WebRequest.Create(url), HttpWebRequest)
        r.Proxy = Nothing
        r.CookieContainer = cookies
        r.Timeout = 120000
        If form IsNot Nothing Then
            r.Method = "POST"
            r.ContentType = "application/x-www-form-urlencoded"
            Using w As New StreamWriter(r.GetRequestStream())
                w.Write(form)
            End Using
        End If
        Using response = r.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>Serves a copy of a site folder (its pages, the dashboard viewer's too), on the test database, with its host and hands its address to the check.</summary>
    Friend Shared Sub Serve(ByVal part As String, ByVal assembly As String, ByVal port As Integer, ByVal check As Action(Of String))
        ' Opening and disposing an updated application first brings the test database schema up to
        ' date.
        TestDatabase.UpdatedApplication().Dispose()
        Dim root As String = RepositoryRoot()
        ' The "N" format gives 32 hex digits without dashes, so every call gets its own folder.
        Dim site As String = Path.Combine(Path.GetTempPath(), "alronix-site-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(site, "bin"))
        Directory.CreateDirectory(Path.Combine(site, "Controls"))
        ' The Controls folder created above must exist before DashboardViewer.aspx can be copied
        ' into it.
        For Each f In {"Default.aspx", "Global.asax", "Web.config", "Model.xafml", Path.Combine("Controls", "DashboardViewer.aspx")}
            File.Copy(Path.Combine(root, part, "src", f), Path.Combine(site, f))
        Next
        For Each f In Directory.GetFiles(Path.Combine(root, part, "src", "bin"))
            File.Copy(f, Path.Combine(site, "bin", Path.GetFileName(f)))
        Next
        ' Only the copied Web.config is rewritten, so the served site uses alronix_test and the
        ' source tree is untouched.
        File.WriteAllText(Path.Combine(site, "Web.config"), File.ReadAllText(Path.Combine(site, "Web.config")).Replace("Database=alronix;", "Database=alronix_test;"))
        ' DBUpdater receives two quoted arguments: the site assembly's path and the test
        ' connection string.
        Run(Path.Combine(root, "stubs", "DBUpdater", "bin", "Debug", "DBUpdater.exe"), """" & Path.Combine(site, "bin", assembly) & """ """ & TestDatabase.ConnectionString & """")
        Using host = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(root, "stubs", "WebHost", "bin", "Debug", "WebHost.exe") & """ --port " & port & " --address 127.0.0.1 --root """ & site & """") With {.UseShellExecute = False})
            Try
                ' The check starts only once the host's port accepts connections.
                TestDatabase.WaitForPort(port)
                check("http://127.0.0.1:" & port & "/Default.aspx")
            Finally
                host.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The first GET must show the logon form, and its cookies are kept for the POST. The reply is
    ''' HTML-decoded so that accented text in the assertions matches.
    ''' </summary>
    Private Shared Function LogOn(ByVal url As String, ByVal user As String, ByVal password As String) As String
        Dim cookies As New CookieContainer()
        Assert.Contains("p_Password", Request(url, cookies))
        Return WebUtility.HtmlDecode(Request(url, cookies, "do=logon&p_UserName=" & user & "&p_Password=" & password))
    End Function

    <Fact>
    Public Sub SupportSiteRefusesAUserWithoutCustomer()
        Serve("001_part", "AlroNix.Support.Web.dll", 8097,
              Sub(url)
                  Dim page As String = LogOn(url, "SysAdmin", "SysAdmin")
                  ' A refused logon shows the application's message with the password field again,
                  ' so the form is shown once more.
                  Assert.Contains("nem jogosult a rendszer", page)
                  Assert.Contains("p_Password", page)
              End Sub)
    End Sub

    ''' <summary>A contact of a customer registered as subcontractor stays on; a plain customer's contact is refused.</summary>
    <Fact>
    Public Sub SubcontractorSiteKeepsOnlySubcontractorContacts()
        ' Takes the first eight hex digits of a new Guid, so "sub" & tag is an 11-character user
        ' name that is new on each run.
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            ' The True pass makes "sub"+tag and also registers its customer as a Subcontractor.
            ' The False pass makes "cust"+tag with only a customer and a contact.
            For Each isSubcontractor In {True, False}
                Dim user = os.CreateObject(Of DevExpress.Persistent.BaseImpl.User)()
                user.UserName = If(isSubcontractor, "sub", "cust") & tag
                user.SetPassword("pw")
                Dim customer = os.CreateObject(Of AlroNix.Module.Customers)()
                customer.Name = "Customer " & user.UserName
                Dim contact = os.CreateObject(Of AlroNix.Module.Contacts)()
                contact.User = user
                contact.Customers = customer
                If isSubcontractor Then os.CreateObject(Of AlroNix.Module.Subcontractor)().Customers = customer
            Next
            ' One commit saves both users before the site is served.
            os.CommitChanges()
        End Using
        Serve("004_part", "AlroNix.Contractor.Web.dll", 8098,
              Sub(url)
                  Dim page As String = LogOn(url, "sub" & tag, "pw")
                  ' The subcontractor's contact gets past the form: no refusal message and no
                  ' password field.
                  Assert.DoesNotContain("nem jogosult a rendszer", page)
                  Assert.DoesNotContain("p_Password", page)
                  Assert.Contains("nem jogosult a rendszer", LogOn(url, "cust" & tag, "pw"))
              End Sub)
    End Sub

    ''' <summary>
    ''' A customer's contact runs the support site's list actions with no row selected: the business
    ''' directory's dashboard, and the log print, whose pop-up then has no workplace to print.
    ''' </summary>
    <Fact>
    Public Sub SupportSiteActionsRunWithNoRowSelected()
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim user = os.CreateObject(Of DevExpress.Persistent.BaseImpl.User)()
            user.UserName = "sup" & tag
            user.SetPassword("pw")
            Dim contact = os.CreateObject(Of AlroNix.Module.Contacts)()
            contact.User = user
            contact.Customers = os.CreateObject(Of AlroNix.Module.Customers)()
            contact.Customers.Name = "Customer " & tag
            os.CommitChanges()
        End Using
        Serve("001_part", "AlroNix.Support.Web.dll", 8099,
              Sub(url)
                  Dim cookies As New CookieContainer()
                  ' This GET only opens the session in the container, and its body is ignored.
                  Request(url, cookies)
                  Assert.DoesNotContain("p_Password", Request(url, cookies, "do=logon&p_UserName=sup" & tag & "&p_Password=pw"))
                  ' Navigation goes through the do=nav query, and the business directory list must
                  ' offer the dashboard action.
                  Assert.Contains("aOpenDashboardforView", Request(url & "?do=nav&item=BusinessDirectory_ListView", cookies))
                  ' The action is posted with no row selected, and the page must carry no error
                  ' block.
                  Assert.DoesNotContain("class=""error""", Request(url, cookies, "do=action&id=aOpenDashboardforView"))
                  ' Opens the log list in this session so the print action that follows runs from
                  ' it.
                  Request(url & "?do=nav&item=OperationalLog_ListView_Support", cookies)
                  Dim popup As String = Request(url, cookies, "do=action&id=aOperationLog_PrintLogs")
                  Assert.DoesNotContain("class=""error""", popup)
                  ' The pop-up must offer its execute action, which is then posted with no
                  ' workplace chosen.
                  Assert.Contains("aOperationLog_PrintLog_Execute", popup)
                  Assert.DoesNotContain("class=""error""", Request(url, cookies, "do=action&id=aOperationLog_PrintLog_Execute"))
              End Sub)
    End Sub
End Class
