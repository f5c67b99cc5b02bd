' Drives the subcontractor web site end to end over plain HTTP. Each test first seeds and commits
' objects through an object space, then has WebTests.Serve host the site and runs form posts
' against it with a cookie container that keeps the logged-on session. Page and PostFile return
' the HTML-decoded answer, so assertions search it for field names, action ids and object keys.
' Sheet and NavigationRow read the database through a new application to see what the site saved.
' Every test builds a random eight-character tag, so the user names, descriptions and short names
' it creates stay apart from other runs sharing the database.
Imports System.IO
Imports System.Net
Imports AlroNix.Module
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' The subcontractor site (004) as its host serves it: a subcontractor's contact opens a work sheet
''' and closes it with the signed PDF, which moves it from the open list to the closed one; the navigation items a subcontractor role is denied leave the
''' navigation of that role's users, and come back when enabled again.
''' </summary>
Public Class SiteTests
    ''' <summary>A customer registered as subcontractor with a contact whose user (returned) is named after the tag (password pw).</summary>
    Private Shared Function NewSubcontractor(ByVal os As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal tag As String, ByRef subcontractor As Subcontractor) As User
        ' The tests log on as this user and act for this subcontractor, so the chain from user to
        ' contact to customer to subcontractor is what links the two here; the password is always
        ' pw, which LogOn relies on.
        Dim user = os.CreateObject(Of User)()
        user.UserName = "sub" & tag
        user.SetPassword("pw")
        Dim customer = os.CreateObject(Of Customers)()
        customer.Name = "Subcontractor " & tag
        Dim contact = os.CreateObject(Of Contacts)()
        contact.User = user
        contact.Customers = customer
        ' The subcontractor goes back through the ByRef parameter because the return value is
        ' already the user; callers pass Nothing and read it after the call.
        subcontractor = os.CreateObject(Of Subcontractor)()
        subcontractor.Customers = customer
        Return user
    End Function

    Private Shared Function Page(ByVal url As String, ByVal cookies As CookieContainer, Optional ByVal form As String = Nothing) As String
        ' Decoding lets assertions compare against literal characters such as the quotes in
        ' class="error", not their entity forms.
        Return WebUtility.HtmlDecode(WebTests.Request(url, cookies, form))
    End Function

    Private Shared Function LogOn(ByVal url As String, ByVal user As String) As CookieContainer
        ' The first GET gets the session cookie before the logon form is posted; the logon is
        ' taken as accepted when the answer no longer holds the password field.
        Dim cookies As New CookieContainer()
        Page(url, cookies)
        Assert.DoesNotContain("p_Password", Page(url, cookies, "do=logon&p_UserName=" & user & "&p_Password=pw"))
        Return cookies
    End Function

    ''' <summary>Posts the popup's OK with a file, as the browser sends a form with a file field.</summary>
    Private Shared Function PostFile(ByVal url As String, ByVal cookies As CookieContainer, ByVal field As String, ByVal fileName As String, ByVal content As Byte()) As String
        ' A fresh GUID is the multipart boundary, so it cannot occur inside the field values or
        ' the file bytes.
        Dim boundary As String = Guid.NewGuid().ToString("N")
        Dim r = CType(WebRequest.Create(url), HttpWebRequest)
        ' With no proxy the request goes straight to the locally served site.
        r.Proxy = Nothing
        r.CookieContainer = cookies
        r.Method = "POST"
        r.ContentType = "multipart/form-data; boundary=" & boundary
        Using s = r.GetRequestStream(), w As New StreamWriter(s)
            ' The do=popupok part comes first, then the file part's headers; Flush must run before
            ' the raw bytes go to the underlying stream, or the buffered header text would land
            ' after the content.
            w.Write("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""do""" & vbCrLf & vbCrLf & "popupok" & vbCrLf)
            w.Write("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & field & """; filename=""" & fileName & """" & vbCrLf & "Content-Type: application/pdf" & vbCrLf & vbCrLf)
            w.Flush()
            s.Write(content, 0, content.Length)
            w.Write(vbCrLf & "--" & boundary & "--" & vbCrLf)
        End Using
        ' Disposing the writer and stream above completes the request body before GetResponse
        ' sends it.
        Using response = r.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Return WebUtility.HtmlDecode(reader.ReadToEnd())
        End Using
    End Function

    ''' <summary>
    ''' Each call opens its own application and object space, so the sheet reflects what the site
    ''' has committed by then; the ? in criteria is filled with value, and no match gives Nothing,
    ''' which callers then fail on.
    ''' </summary>
    Private Shared Function Sheet(ByVal criteria As String, ByVal value As Object) As WorkSheet_Header
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Return os.FindObject(Of WorkSheet_Header)(CriteriaOperator.Parse(criteria, value))
        End Using
    End Function

    <Fact>
    Public Sub SubcontractorOpensAndClosesAWorkSheet()
        ' Eight hex digits of a GUID are enough to keep this run's names apart.
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim workPlace, sheetType, from As String
        ' The work place gets a new customer and from, SubcontractorCustomers joins the
        ' subcontractor to that customer, and the type's ReportData names WorkSheet_Header as its
        ' data type; keys are kept as strings because the served site needs them as form values
        ' after this space is gone.
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim subcontractor As Subcontractor = Nothing
            NewSubcontractor(os, tag, subcontractor)
            Dim place = os.CreateObject(Of WorkPlace)()
            place.ShortName = "Place " & tag
            place.Customers = os.CreateObject(Of Customers)()
            place.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            Dim type = os.CreateObject(Of WorkSheetType)()
            type.ReportData = os.CreateObject(Of ReportData)()
            type.ReportData.DataTypeName = GetType(WorkSheet_Header).FullName
            Dim link = os.CreateObject(Of SubcontractorCustomers)()
            link.Subcontractor = subcontractor
            link.Customers = place.Customers
            os.CommitChanges()
            workPlace = place.Oid.ToString()
            sheetType = type.Oid.ToString()
            from = place.CustomersFrom.Oid.ToString()
        End Using
        ' Serve hosts the site and calls the lambda with its base url; each test here passes its
        ' own port.
        WebTests.Serve("004_part", "AlroNix.Contractor.Web.dll", 8086,
              Sub(url)
                  Dim cookies = LogOn(url, "sub" & tag)
                  ' Navigating to the list first makes it the view the following action post runs
                  ' on.
                  Page(url & "?do=nav&item=WorkSheet_Header_ListView_Subcontractor", cookies)
                  Assert.Contains("f_WorkPlace", Page(url, cookies, "do=action&id=aOpenWorkSheet_Subcontractor"))
                  ' The tag goes in as the description so Sheet can find the new sheet afterwards.
                  Dim saved As String = Page(url, cookies, "do=popupok&f_WorkPlace=" & workPlace & "&f_WorkSheetType=" & sheetType & "&f_CustomersFrom=" & from & "&f_Description=" & tag)
                  Assert.DoesNotContain("class=""error""", saved)
                  ' The work sheet is saved with its printed PDF although no program opens the PDF on the server.
                  Dim opened = Sheet("Description = ?", tag)
                  Assert.Equal(eWorkSheetState.eOpened, opened.WorkSheetState)
                  Assert.NotNull(opened.WorkSheetFile_Original)
                  ' each list holds the sheets of its state: the open sheet leaves for the closed list when closed
                  Dim key As String = opened.Oid.ToString()
                  ' Before closing, the key is in the open list only.
                  Assert.DoesNotContain(key, Page(url & "?do=nav&item=WorkSheet_Header_ListView_Subcontractor_Closed", cookies))
                  Assert.Contains(key, Page(url & "?do=nav&item=WorkSheet_Header_ListView_Subcontractor", cookies))
                  Assert.Contains("f_WorkSheetFile", Page(url, cookies, "do=action&id=aCloseWorkSheet_Subcontractor&sel=" & opened.Oid.ToString()))
                  ' without the signed file the close is refused, its message on the page that answers OK
                  Assert.Contains("munkalapot csatolni!", Page(url, cookies, "do=popupok"))
                  ' The state is read from the database, since the refusal message alone does not
                  ' show what was saved.
                  Assert.Equal(eWorkSheetState.eOpened, Sheet("Oid = ?", opened.Oid).WorkSheetState)
                  ' The close popup is opened again, so the multipart OK answers a freshly opened
                  ' popup.
                  Page(url, cookies, "do=action&id=aCloseWorkSheet_Subcontractor&sel=" & opened.Oid.ToString())
                  ' The bytes only begin like a PDF; the test checks just the resulting state and
                  ' the stored file name.
                  PostFile(url, cookies, "f_WorkSheetFile", "signed.pdf", Text.Encoding.ASCII.GetBytes("%PDF-1.4 signed"))
                  Dim closed = Sheet("Oid = ?", opened.Oid)
                  Assert.Equal(eWorkSheetState.eClosed, closed.WorkSheetState)
                  Assert.Equal("signed.pdf", closed.WorkSheetFile.FileName)
                  Assert.Contains(key, Page(url & "?do=nav&item=WorkSheet_Header_ListView_Subcontractor_Closed", cookies))
                  Assert.DoesNotContain(key, Page(url & "?do=nav&item=WorkSheet_Header_ListView_Subcontractor", cookies))
              End Sub)
    End Sub

    ''' <summary>
    ''' Unlike the test above, the type has no ReportData and the work place no customer; the sheet
    ''' is opened from a question whose responsible user is the subcontractor's, with that question
    ''' selected.
    ''' </summary>
    <Fact>
    Public Sub SubcontractorOpensAWorkSheetFromAQuestionWhoseWorkSheetTypeHasNoReport()
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim question, workPlace, sheetType, from As String
        Using app = TestDatabase.LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim subcontractor As Subcontractor = Nothing
            Dim asked = os.CreateObject(Of Question)()
            asked.Subject = tag
            asked.UserResponsible = NewSubcontractor(os, tag, subcontractor)
            asked.Customers = os.CreateObject(Of Customers)()
            Dim place = os.CreateObject(Of WorkPlace)()
            place.ShortName = "Place " & tag
            place.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            Dim type = os.CreateObject(Of WorkSheetType)()
            os.CommitChanges()
            question = asked.Oid.ToString()
            workPlace = place.Oid.ToString()
            sheetType = type.Oid.ToString()
            from = place.CustomersFrom.Oid.ToString()
        End Using
        WebTests.Serve("004_part", "AlroNix.Contractor.Web.dll", 8089,
              Sub(url)
                  Dim cookies = LogOn(url, "sub" & tag)
                  Page(url & "?do=nav&item=Question_ListView_Subcontractor", cookies)
                  Assert.Contains("f_WorkPlace", Page(url, cookies, "do=action&id=aOpenWorkSheet_Subcontractor_Question&sel=" & question))
                  Assert.DoesNotContain("class=""error""", Page(url, cookies, "do=popupok&f_WorkPlace=" & workPlace & "&f_WorkSheetType=" & sheetType & "&f_CustomersFrom=" & from & "&f_Description=" & tag))
                  Assert.Equal(eWorkSheetState.eOpened, Sheet("Description = ?", tag).WorkSheetState)
              End Sub)
    End Sub

    ''' <summary>The key of the navigation popup's row of an item, listed for the user who opened the popup.</summary>
    Private Shared Function NavigationRow(ByVal user As String, ByVal item As String) As String
        ' Finds the user's Oid, then the ModelNavigation row whose MasterKey is that Oid and whose
        ' Name is the item; the popup's OK selects its row by this key.
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim key As Guid = os.FindObject(Of User)(CriteriaOperator.Parse("UserName = ?", user)).Oid
            Return os.FindObject(Of ModelNavigation)(CriteriaOperator.Parse("MasterKey = ? And Name = ?", key, item)).Oid.ToString()
        End Using
    End Function

    <Fact>
    Public Sub SubcontractorRoleNavigationIsDisabledAndEnabled()
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim role As String
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim subcontractor As Subcontractor = Nothing
            Dim userRole = os.CreateObject(Of SubcontractorUserRoles)()
            userRole.User = NewSubcontractor(os, tag, subcontractor)
            userRole.Subcontractor = subcontractor
            userRole.SubcontractorRoles = os.CreateObject(Of SubcontractorRoles)()
            userRole.SubcontractorRoles.ShortName = "Role " & tag
            os.CommitChanges()
            role = userRole.SubcontractorRoles.Oid.ToString()
        End Using
        Const item As String = "Contracts_ListView_Subcontractor"
        WebTests.Serve("004_part", "AlroNix.Contractor.Web.dll", 8087,
              Sub(url)
                  ' Disable runs before enable, so the second pass undoes the first:
                  ' EndsWith("Enable") gives False then True, and the item must be hidden after
                  ' the first pass and shown after the second.
                  For Each action In {"aSubcontractorNavigationDisable", "aSubcontractorNavigationEnable"}
                      ' Each pass logs on anew and starts from the roles list, where the action
                      ' runs with the role selected and its popup lists the item.
                      Dim cookies = LogOn(url, "sub" & tag)
                      Page(url & "?do=nav&item=SubcontractorRoles_ListView_Subcontractor", cookies)
                      Assert.Contains(item, Page(url, cookies, "do=action&id=" & action & "&sel=" & role))
                      Page(url, cookies, "do=popupok&sel=" & NavigationRow("sub" & tag, item))
                      ' The check uses yet another fresh logon, so the navigation it reads is
                      ' built after the role's change, not by the session that made it.
                      Dim shown As Boolean = Page(url, LogOn(url, "sub" & tag)).Contains("item=" & item)
                      Assert.Equal(action.EndsWith("Enable"), shown)
                  Next
              End Sub)
    End Sub
End Class
