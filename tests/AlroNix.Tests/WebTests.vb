Imports System.IO
Imports System.Net

''' <summary>
''' The support web site (001) as its host serves it: a user whose contact has no customer (SysAdmin
''' has no contact) is refused with the application's message and gets the logon page again.
''' </summary>
Public Class WebTests
    Private Shared Function RepositoryRoot() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(d.FullName, "AlroNix.sln"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    Private Shared Sub Run(ByVal exe As String, ByVal args As String)
        Using p = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    Private Shared Function Request(ByVal url As String, ByVal cookies As CookieContainer, Optional ByVal form As String = Nothing) As String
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

    <Fact>
    Public Sub SupportSiteRefusesAUserWithoutCustomer()
        TestDatabase.UpdatedApplication().Dispose()
        Dim root As String = RepositoryRoot()
        Dim site As String = Path.Combine(Path.GetTempPath(), "alronix-support-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(site, "bin"))
        For Each f In {"Default.aspx", "Global.asax", "Web.config"}
            File.Copy(Path.Combine(root, "001_part", "src", f), Path.Combine(site, f))
        Next
        For Each f In Directory.GetFiles(Path.Combine(root, "001_part", "src", "bin"))
            File.Copy(f, Path.Combine(site, "bin", Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(site, "Web.config"), File.ReadAllText(Path.Combine(site, "Web.config")).Replace("Database=alronix;", "Database=alronix_test;"))
        Run(Path.Combine(root, "stubs", "DBUpdater", "bin", "Debug", "DBUpdater.exe"), """" & Path.Combine(site, "bin", "AlroNix.Support.Web.dll") & """ """ & TestDatabase.ConnectionString & """")
        Using host = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(root, "stubs", "WebHost", "bin", "Debug", "WebHost.exe") & """ --port 8097 --address 127.0.0.1 --root """ & site & """") With {.UseShellExecute = False})
            Try
                Threading.Thread.Sleep(3000)
                Dim cookies As New CookieContainer()
                Assert.Contains("p_Password", Request("http://127.0.0.1:8097/Default.aspx", cookies))
                Dim page As String = WebUtility.HtmlDecode(Request("http://127.0.0.1:8097/Default.aspx", cookies, "do=logon&p_UserName=SysAdmin&p_Password=SysAdmin"))
                Assert.Contains("nem jogosult a rendszer", page)
                Assert.Contains("p_Password", page)
            Finally
                host.Kill()
            End Try
        End Using
    End Sub
End Class
