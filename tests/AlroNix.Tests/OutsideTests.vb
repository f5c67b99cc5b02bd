' Runs the program's spreadsheet import and its meeting notice e-mail against real outside code on
' this machine. ImportSheet writes a workbook into a per-test temporary folder with the DevExpress
' spreadsheet library. It points the process's current directory there and presses an import
' action on a detail view of a new XLSImports. The action runs on its own thread, so a blocking
' message box fails the test instead of hanging it. The import tests read the stored objects back
' through a fresh application and object space. The mail test starts a local SMTP service on the
' same folder and reads the single message file found there.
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
    ''' <summary>
    ''' CreateDirectory makes the per-test folder and its Excels subfolder in one call;
    ''' Parent.FullName keeps the outer folder, which is the current directory during an import and
    ''' the folder given to the SMTP service.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), name, "Excels")).Parent.FullName

    ''' <summary>Writes the rows as the sheet of the program's workbook, Excels\XLSImports.xlsx in the test's folder, and runs the import on a new XLSImports there.</summary>
    Private Sub ImportSheet(ByVal action As String, ByVal sheetName As String, ByVal rows()() As Object)
        Dim book As New DevExpress.Spreadsheet.Workbook()
        Dim sheet = book.Worksheets(0)
        sheet.Name = sheetName
        ' Cells are filled from the jagged array row by row, so row 0 is the header row and a
        ' shorter row leaves its trailing cells empty.
        For r As Integer = 0 To rows.Length - 1
            For c As Integer = 0 To rows(r).Length - 1
                sheet.Cells(r, c).SetValue(rows(r)(c))
            Next
        Next
        ' The same path is overwritten on each call, so a second import in one test reads only the
        ' sheet written just before it.
        book.SaveDocument(Path.Combine(folder, "Excels", "XLSImports.xlsx"), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
        Dim current As String = Environment.CurrentDirectory
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Using window = app.CreateWindow(TemplateContext.View, Nothing, False)
                ' The XLSImports is created but never committed; the detail view exists only so
                ' the XLSImportsVC controller has a window to take its action from.
                window.SetView(app.CreateDetailView(os, "XLSImports_DetailView", True, os.CreateObject(Of XLSImports)()))
                ' The import ends with a message box on an error: it runs beside the test, which waits a minute.
                Dim import As New Threading.Thread(Sub() CType(window.GetController(Of XLSImportsVC)().Actions(action), SimpleAction).DoExecute())
                ' A background thread does not keep the test process alive if the import is still
                ' stuck at a message when Join gives up.
                import.IsBackground = True
                ' The current directory is process-wide, so it is set just before the thread
                ' starts and restored right after Join, before the assert, whether or not the
                ' import finished.
                Environment.CurrentDirectory = folder
                import.Start()
                Dim finished As Boolean = import.Join(60000)
                Environment.CurrentDirectory = current
                Assert.True(finished, "The import stopped at a message.")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub XLSImportMakesTheCustomersOfTheWorkbook()
        ' Each data row fills only the first seven of the fourteen header columns; the second
        ' value is a type number (1, 2 or 4).
        ImportSheet("Import_XLS_Customers", "Ügyfelek", {
            New Object() {"Név", "Ügyfél tipus", "Ügyfélszám", "Ország", "Város", "Irányítószám", "Utca házszám", "Adószám", "EU adószám", "Email", "WEB", "Telefon1", "Telefon2", "Fax"},
            New Object() {name & " Kft", 1.0, name & "-1", "HU", "Budapest", "1111", "Fő utca 1"},
            New Object() {name & " Bt", 2.0, name & "-2", "HU", "Szeged", "6720", "Kárász u. 2"},
            New Object() {name & " Zrt", 4.0, name & "-4", "HU", "Pécs", "7621", "Király u. 4"}})
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim first = os.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber = ?", name & "-1"))
            Assert.Equal(name & " Kft", first.FullName)
            Assert.Equal("Budapest", first.Address1.City)
            Assert.Equal("Szeged", os.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber = ?", name & "-2")).Address1.City)
            ' The row of type 4 is looked up as a CustomersFrom by its name, while the rows of
            ' types 1 and 2 are found as Customers by their numbers.
            Assert.Equal("Pécs", os.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("Name = ?", name & " Zrt")).Address1.City)
        End Using
    End Sub

    <Fact>
    Public Sub XLSImportOfTheSameBankAccountsTwiceLeavesOneAccountPerStoredNumber()
        ' a 16-character number is stored padded to 24 characters, a 24-character one as it is
        Dim sheet()() As Object = {
            New Object() {"Bankszámlaszám", "Ügyfélszám", "Bank megnevezése", "IBAN", "SWIFT"},
            New Object() {name & "00000", "", "OTP Bank", "", ""},
            New Object() {name & "1234567890123", "", "K&H Bank", "", ""}}
        ImportSheet("Import_XLS_CustomersBankAccounts", "Bankszámlák", sheet)
        ' Importing the identical sheet again checks that the second run reuses the accounts of
        ' the first rather than adding copies.
        ImportSheet("Import_XLS_CustomersBankAccounts", "Bankszámlák", sheet)
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            ' The name prefix limits the check to this test's accounts; ordering makes the
            ' comparison independent of database order. Example: name is 11 characters, so name &
            ' "00000" is 16 and must come back as name plus thirteen zeros, 24 characters, while
            ' the 24-character number stays as it is.
            Dim numbers = os.GetObjects(Of CustomerBankAccounts)(CriteriaOperator.Parse("StartsWith(AccountNumber, ?)", name)).Select(Function(a) a.AccountNumber).OrderBy(Function(n) n)
            Assert.Equal({name & "0000000000000", name & "1234567890123"}, numbers)
        End Using
    End Sub

    ''' <summary>An opening balance row of an unknown partner is skipped and leaves no document or row behind in the next row's commit.</summary>
    <Fact>
    Public Sub XLSImportOfOpeningBalancesStoresOnlyTheDocumentsOfTheRowsItTakes()
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            ' The sheet refers to CustomersFrom -O and Customers -P; the partner -X of the first
            ' data row is never created.
            os.CreateObject(Of CustomersFrom)().CustomerNumber = name & "-O"
            os.CreateObject(Of Customers)().CustomerNumber = name & "-P"
            os.CommitChanges()
        End Using
        Dim counts = Function()
                         ' Each count uses a new application and object space, so it sees only
                         ' committed documents and rows.
                         Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
                             Return {os.GetObjects(Of GLAccounts)().Count, os.GetObjects(Of GLRows)().Count}
                         End Using
                     End Function
        Dim before = counts()
        ImportSheet("Import_XLS_GLAccounts", "Folyószámla nyitó", {
            New Object() {"Sajátcég", "Partner sorszáma", "Partner típusa", "Deviza", "Pontozási Információ", "Egyenleg HUF", "Egyenleg DEV", "Kiállítás dátuma", "Teljesítés dátuma", "Fizetési határidõ"},
            New Object() {name & "-O", name & "-X", 0.0, "HUF", name & "-1", 1000.0, 0.0, "2026.01.15", "2026.01.15", "2026.02.15"},
            New Object() {name & "-O", name & "-P", 0.0, "HUF", name & "-2", 2000.0, 0.0, "2026.01.15", "2026.01.15", "2026.02.15"}})
        ' Exactly one document and one row more than before: the -X row adds nothing, the -P row
        ' adds one of each.
        Assert.Equal({before(0) + 1, before(1) + 1}, counts())
    End Sub

    <Fact>
    Public Sub NewCustomerMeetingSendsItsNoticeThroughTheSMTPSettings()
        ' The service gets this test's folder and port 2526; a background thread lets the process
        ' end while it still listens.
        Dim server As New Threading.Thread(Sub() SmtpService.Program.Main({folder, "2526"}))
        server.IsBackground = True
        server.Start()
        ' Nothing may try to send before the service accepts connections on the port.
        TestDatabase.WaitForPort(2526)
        TestDatabase.UpdatedApplication().Dispose()
        TestDatabase.UseSignInService()
        ' The program's own application class and logon are used, so the meeting is saved as in a
        ' signed-in session of the given company.
        Using app As AlroNixWindowsFormsApplication = AlroNixWindowsFormsApplication.CreateApplication()
            app.Setup()
            app.Logon(New ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "ALRONIX_TEST"})
            Using os = TestDatabase.NewObjectSpace(app)
                ' 1=1 matches every record, so FindObject returns the first WebParameters found;
                ' its SMTP fields are pointed at the local service without SSL.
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
                ' Saving the new meeting is what sends the notice; EmailHasBeenSent is then read
                ' on the same object.
                os.CommitChanges()
                Assert.True(meeting.EmailHasBeenSent)
            End Using
        End Using
        ' Single fails on zero or several .eml files, so exactly one message must have landed in
        ' this test's own folder.
        Dim message As String = File.ReadAllText(Directory.GetFiles(folder, "*.eml").Single())
        Assert.Contains("To: " & name & "@customer.example", message)
        Assert.Contains("From: support@alronix.example", message)
    End Sub
End Class
