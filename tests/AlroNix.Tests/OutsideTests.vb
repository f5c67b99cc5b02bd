Imports System.IO
Imports AlroNix.Module.Win
Imports DevExpress.ExpressApp.Actions

''' <summary>
''' Outside code on this machine: the spreadsheet import reads its workbook through the program's
''' OleDb calls, and a new customer meeting sends its notice through WebParameters' SMTP settings.
''' </summary>
Public Class OutsideTests
    ' Each test has a new name and a folder of that name, with Excels in it.
    Private ReadOnly name As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 10)
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), name, "Excels")).Parent.FullName

    <Fact>
    Public Sub XLSImportMakesTheCustomersOfTheWorkbook()
        Dim book As New DevExpress.Spreadsheet.Workbook()
        Dim sheet = book.Worksheets(0)
        sheet.Name = "Ügyfelek"
        Dim rows()() As String = {
            New String() {"Név", "Ügyfél tipus", "Ügyfélszám", "Ország", "Város", "Irányítószám", "Utca házszám", "Adószám", "EU adószám", "Email", "WEB", "Telefon1", "Telefon2", "Fax"},
            New String() {name & " Kft", "1", name & "-1", "HU", "Budapest", "1111", "Fő utca 1"},
            New String() {name & " Bt", "2", name & "-2", "HU", "Szeged", "6720", "Kárász u. 2"},
            New String() {name & " Zrt", "4", name & "-4", "HU", "Pécs", "7621", "Király u. 4"}}
        For r As Integer = 0 To rows.Length - 1
            For c As Integer = 0 To rows(r).Length - 1
                sheet.Cells(r, c).SetValue(If(c = 1 AndAlso r > 0, CObj(CDbl(rows(r)(c))), rows(r)(c)))
            Next
        Next
        book.SaveDocument(Path.Combine(folder, "Excels", "XLSImports.xlsx"), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
        Dim current As String = Environment.CurrentDirectory
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Using window = app.CreateWindow(TemplateContext.View, Nothing, False)
                window.SetView(app.CreateDetailView(os, "XLSImports_DetailView", True, os.CreateObject(Of XLSImports)()))
                ' The import ends with a message box on an error: it runs beside the test, which waits a minute.
                Dim import As New Threading.Thread(Sub() CType(window.GetController(Of XLSImportsVC)().Actions("Import_XLS_Customers"), SimpleAction).DoExecute())
                import.IsBackground = True
                Environment.CurrentDirectory = folder
                import.Start()
                Dim finished As Boolean = import.Join(60000)
                Environment.CurrentDirectory = current
                Assert.True(finished, "The import stopped at a message.")
            End Using
        End Using
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim first = os.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber = ?", name & "-1"))
            Assert.Equal(name & " Kft", first.FullName)
            Assert.Equal("Budapest", first.Address1.City)
            Assert.Equal("Szeged", os.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber = ?", name & "-2")).Address1.City)
            Assert.Equal("Pécs", os.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("Name = ?", name & " Zrt")).Address1.City)
        End Using
    End Sub

    <Fact>
    Public Sub NewCustomerMeetingSendsItsNoticeThroughTheSMTPSettings()
        Dim server As New Threading.Thread(Sub() SmtpService.Program.Main({folder, "2526"}))
        server.IsBackground = True
        server.Start()
        TestDatabase.WaitForPort(2526)
        TestDatabase.UpdatedApplication().Dispose()
        TestDatabase.UseSignInService()
        Using app As AlroNixWindowsFormsApplication = AlroNixWindowsFormsApplication.CreateApplication()
            app.Setup()
            app.Logon(New ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "ALRONIX_TEST"})
            Using os = TestDatabase.NewObjectSpace(app)
                Dim settings = os.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
                settings.SMTPHost = "127.0.0.1"
                settings.SMTPPort = 2526
                settings.SMTPUserName = "alronix"
                settings.EnableSsl = False
                settings.Email_SupportAdmin = "support@alronix.example"
                Dim customer = os.CreateObject(Of Customers)()
                customer.Email = name & "@customer.example"
                Dim meeting = os.CreateObject(Of CustomersMeeting)()
                meeting.Customers = customer
                os.CommitChanges()
                Assert.True(meeting.EmailHasBeenSent)
            End Using
        End Using
        Dim message As String = File.ReadAllText(Directory.GetFiles(folder, "*.eml").Single())
        Assert.Contains("To: " & name & "@customer.example", message)
        Assert.Contains("From: support@alronix.example", message)
    End Sub
End Class
