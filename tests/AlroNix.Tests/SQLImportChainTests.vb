' Drives the program's import actions against MariaDB source databases that the tests build on the
' local server, then reads the results back through a new object space. Source recreates a named
' database from a test's statements. Import commits an SQLImports record that points at that
' server and runs one SQLImportsVC action on its detail view. ImportTwice repeats that for a new
' company, so a rerun must add no duplicates. Dialog messages gathered by the shared DialogCloser
' are cleared for each test; the last test hosts a Corner view in a real form.
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module.Win

''' <summary>
''' The imports from the predecessor's SQL Server databases (SQLImportsVC on an SQLImports record's
''' detail view, XLSImportsVC's invoices named by a workbook), reading source databases that each
''' test makes in the test run's MariaDB; and the corner's day sheet of the same navigation group
''' (CornerVC on a Corner's detail view).
''' </summary>
Public Class SQLImportChainTests
    ''' <summary>
    ''' Taken from TestDatabase; the tests assert its Messages list is empty after an import, so it
    ''' must hold only this test's dialogs.
    ''' </summary>
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so this clears any messages left by
    ''' an earlier test before the next one runs.
    ''' </summary>
    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>Makes the source database anew with the statements' tables and rows.</summary>
    Private Shared Sub Source(ByVal database As String, ByVal ParamArray statements() As String)
        ' Connects as root with an empty password and no default database, so the connection does
        ' not rest on the database it is about to drop.
        Using c As New MySqlConnector.MySqlConnection("Server=127.0.0.1;User ID=root;Password=")
            c.Open()
            ' Runs drop, create with utf8mb4 (which keeps the accented text of the rows) and use
            ' before the caller's statements, all on one connection so that use applies to them.
            ' With no statements the result is an empty database. A name reused by several tests
            ' loses the earlier test's tables each time.
            For Each s In {"drop database if exists " & database, "create database " & database & " character set utf8mb4", "use " & database}.Concat(statements)
                ' Each statement runs on its own; a failing one throws and ends the test before
                ' any import.
                Using cmd As New MySqlConnector.MySqlCommand(s, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Runs the import action on a new SQLImports record of this machine's MariaDB.</summary>
    Private Shared Sub Import(ByVal app As XafApplication, ByVal window As Window, ByVal id As String, Optional ByVal fill As Action(Of SQLImports) = Nothing)
        ' This object space also backs the detail view, so the view shows the record exactly as
        ' committed here.
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim record = os.CreateObject(Of SQLImports)()
        ' Points the import at the local server's root user, where Source built the databases.
        record.SQLServer = "127.0.0.1"
        record.SQLUser = "root"
        record.SQLPassword = ""
        ' Lets a test set further fields, such as the company or the date range, before the
        ' commit, so they are stored by the time the action reads them.
        If fill IsNot Nothing Then fill(record)
        os.CommitChanges()
        ' CreateDetailView with True makes this the object space's root view; Run gets the
        ' controller type, the view and the action id.
        Run(Of SQLImportsVC)(window, app.CreateDetailView(os, "SQLImports_DetailView", True, record), id)
    End Sub

    <Fact>
    Public Sub CustomersComeFromSqlMainAsCustomersAndSuppliers()
        ' Customer 91002 has no street and no credit line. The closed orders name site 910020
        ' twice, and the site view maps that site back to 91002; 91001's site 910010 is in no
        ' closed order. The contact table also names 91003, which is not a customer.
        Source("sql_Main",
               "create table Ügyféltörzs (Ügyfélszám int, Név varchar(60), Országjel varchar(3), Irányítószám varchar(10), Város varchar(40), Utca varchar(60), Bankszámlaszám varchar(30), AdószámEU varchar(20), Adószám varchar(20), Tipus int, Mode int, Hitelkeret_Összeg decimal(18,2), Hitelkeret_Nap int, Telefon varchar(20), Fax varchar(20), EMail varchar(60), WEB varchar(60))",
               "insert into Ügyféltörzs values (91001, 'Alfa Kft', 'HU', '1111', 'Budapest', 'Fő utca 1', null, null, '111', 0, 1, 500000, 30, null, null, 'alfa@example.com', null), (91002, 'Béta Zrt', 'HU', '6720', 'Szeged', null, null, null, '222', 0, 1, null, null, null, null, null, null)",
               "create table Ügyféltörzs_Kapcsolat (Ügyfélszám int)",
               "insert into Ügyféltörzs_Kapcsolat values (91001), (91003)",
               "create table Ügyféltörzs_Mode (Mode int, Leírás varchar(20))",
               "insert into Ügyféltörzs_Mode values (1, 'Belföld'), (2, 'EU')",
               "create table Rendelés_Lezárt (Ügyfélszám int)",
               "insert into Rendelés_Lezárt values (910020), (910020)",
               "create table vv_Ügyféltörzs_Telephely2 (Ügyfélszám int, Ügyfélszámx10 int)",
               "insert into vv_Ügyféltörzs_Telephely2 values (91002, 910020), (91001, 910010)")
        ' Each test logs on to a new application and opens a non-main view window for the
        ' controllers to run in.
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Import(app, window, "Import_Customers")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim customer = check.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber='91001'"))
                ' IsNotType checks the exact type: 91001 must not become a supplier, since none of
                ' its sites appear among the closed orders.
                Assert.IsNotType(Of CustomersOrder)(customer)
                ' The address parts land in Address1, and the e-mail comes from the EMail column.
                Assert.Equal({"Alfa Kft", "Budapest", "Fő utca 1", "alfa@example.com"}, {customer.Name, customer.Address1.City, customer.Address1.Street, customer.Email})
                ' The credit-line amount becomes the HUF credit line, so 500000 in the source
                ' gives 500000.0.
                Assert.Equal(500000.0, customer.CreditlineAmountHUF)
                ' a customer ordered from (closed orders name it through its site) is a supplier
                Dim supplier = check.FindObject(Of CustomersOrder)(CriteriaOperator.Parse("CustomerNumber='91002'"))
                ' A null street comes back as an empty string, not Nothing.
                Assert.Equal({"Béta Zrt", "Szeged", ""}, {supplier.Name, supplier.Address1.City, supplier.Address1.Street})
                ' A null credit line becomes 0.
                Assert.Equal(0.0, supplier.CreditlineAmountHUF)
            End Using
        End Using
    End Sub
    <Fact>
    Public Sub WorkflowsListedFromTheSourceDatabaseAreCopiedIntoTheTargetWithTheirSteps()
        ' Six hex characters of a new GUID keep this run's workflow names apart from those of
        ' earlier runs in the persistent target database.
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' With no statements the source is only an empty database; XPO builds its tables below.
        Source("sql_workflow")
        ' An XPO UnitOfWork opened directly on sql_workflow, outside the application, fills the
        ' source with objects of the program's own classes.
        Using uow As New UnitOfWork(New Session With {.ConnectionString = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString("127.0.0.1", "root", "", "sql_workflow")}.DataLayer)
            ' a database of the program (the tables of its classes), with a workflow of two steps
            uow.UpdateSchema(GetType(WorkflowSystem).Assembly.GetTypes())
            Dim workflow As New WorkflowSystem(uow) With {.ShortName = "W" & tag}
            For Each name In {"1", "2"}
                ' Each step is attached through its WorkflowSystem reference, which is what fills
                ' the workflow's WorkflowSystemSteps collection checked after the copy.
                Dim stepOf As New WorkflowSystemSteps(uow) With {.WorkflowSystem = workflow, .ShortName = name & tag}
            Next
            uow.CommitChanges()
        End Using
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The SystemTool record names both ends of the copy: the source built above and
            ' alronix_test, both MySQL on the local server as root.
            Dim tool = os.CreateObject(Of SystemTool)()
            tool.SQLType_From = eSQLType.MySQL
            tool.SQLServer_From = "127.0.0.1"
            tool.SQLUser_From = "root"
            tool.SQLDatabase_From = "sql_workflow"
            tool.SQLType_To = eSQLType.MySQL
            tool.SQLServer_To = "127.0.0.1"
            tool.SQLUser_To = "root"
            tool.SQLDatabase_To = "alronix_test"
            os.CommitChanges()
            ' The action belongs to the record's detail view, so the view is set on the window
            ' before the popup runs.
            window.SetView(app.CreateDetailView(os, "SystemTool_DetailView", True, tool))
            ' The copy runs through the action's popup, and its Boolean result must be True before
            ' the data is checked.
            Assert.True(AcceptPopup(Of AlroNix.Module.SystemTool_VC)(app, window, "aSystemTool_CopyWorkflowSystem"))
            Using check = TestDatabase.NewObjectSpace(app)
                ' The workflow is found by its tagged name through the application's own object
                ' space, which shows the copy landed there.
                Dim copy = check.FindObject(Of WorkflowSystem)(CriteriaOperator.Parse("ShortName=?", "W" & tag))
                Assert.NotNull(copy)
                ' The steps are sorted by name because the collection's order is not fixed; both
                ' tagged steps must have been copied.
                Assert.Equal({"1" & tag, "2" & tag}, copy.WorkflowSystemSteps.Cast(Of WorkflowSystemSteps)().Select(Function(s) s.ShortName).OrderBy(Function(n) n))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CustomerGLParametersComeFromSqlMainWithTheirCostAccountsOfTheYear()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        Source("sql_Cassa",
               "create table Költségek (ID int, Számlaszám varchar(10))",
               "insert into Költségek values (11, 'I" & tag & "'), (12, 'O" & tag & "')")
        Source("sql_Main",
               "create table Ügyféltörzs_Mode (Leírás varchar(20), KöltségIDIn int, KöltségIDOut int, LastLevel int)",
               "insert into Ügyféltörzs_Mode values ('G" & tag & "', 11, 12, 1)")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Using os = TestDatabase.NewObjectSpace(app)
                ' The target accounts are created and committed before the import, which must link
                ' the parameters to them by number.
                TestDatabase.Account(os, "I" & tag)
                TestDatabase.Account(os, "O" & tag)
                os.CommitChanges()
            End Using
            ' The import runs twice; the second run must neither raise a dialog nor add a second
            ' year row.
            Import(app, window, "Import_CustomersGLParameters")
            Import(app, window, "Import_CustomersGLParameters")
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim parameters = check.FindObject(Of CustomersGLParameters)(CriteriaOperator.Parse("ShortName=?", "G" & tag))
                Assert.Equal({"I" & tag, "O" & tag}, {parameters.GetChartOfAccounts(Today.Year, eVATMode.eIn)?.AccountNumber, parameters.GetChartOfAccounts(Today.Year, eVATMode.eOut)?.AccountNumber})
                ' Exactly one year row after two runs: the rerun reuses the parameters' year
                ' instead of adding another.
                Assert.Single(parameters.CustomersGLParametersYear)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ProductsComeFromSqlMainWithTheirGroupsUnitsTariffsAndSuppliers()
        ' Customs tariff 7 is described as Csavarok, and the products refer to it through
        ' ID_Auto_VSZ.
        Source("sql_Auto",
               "create table Auto_VSZ (ID int, Leírás varchar(40))",
               "insert into Auto_VSZ values (7, 'Csavarok'), (8, 'Anyák')")
        ' P-91001 has group CS91 under main group F91, unit k91, price 120, tariff 7 and first
        ' supplier site 910020, which the site view maps to customer 91002. P-91002 has no group,
        ' no tariff and no supplier.
        Source("sql_Main",
               "create table ET (Cikkszám varchar(20), Megnevezés varchar(60), Megnevezés_Angol varchar(60), Csoport varchar(10), MEgys varchar(5), Description varchar(60), Description_Belső varchar(60), Ár decimal(18,2), DevizásÁr decimal(18,2), Ár_Deviza decimal(18,2), Vonalkód varchar(20), Áfahiv varchar(5), ITJ varchar(10), CsEgys int, BeszCsEgys int, Termékkód varchar(10), StratégiaiKód varchar(10), Súly decimal(18,3), Devizanem varchar(3), Származás varchar(3), Ügyfélszám_Beszállító1 int, Ügyfélszám_Beszállító2 int, Ügyfélszám_Beszállító3 int, ID_Auto_VSZ int)",
               "insert into ET values ('P-91001', 'Csavar M6', 'Screw M6', 'CS91', 'k91', null, null, 120, null, null, '599001', null, '7318', 100, 1000, null, null, 0.01, 'HUF', 'HU', 910020, null, null, 7), ('P-91002', 'Anya M6', null, null, 'k91', null, null, 40, null, null, null, null, null, null, null, null, null, null, null, null, null, null, null, null)",
               "create table Főcsoportok (Csoport varchar(10), Megnevezés varchar(40), FőCsoport varchar(10))",
               "insert into Főcsoportok values ('CS91', 'Csavarok', 'F91'), ('AN91', 'Anyák', 'F91')",
               "create table FőCsoportokM (FőCsoport varchar(10))",
               "insert into FőCsoportokM values ('F91'), ('F92')",
               "create table vv_Ügyféltörzs_Telephely2 (Ügyfélszám int, ÜgyfélszámX10 int)",
               "insert into vv_Ügyféltörzs_Telephely2 values (91002, 910020), (91001, 910010)")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim supplier As CustomersOrder
            Using os = TestDatabase.NewObjectSpace(app)
                ' Supplier 91002 may already exist from another test in the same database; reusing
                ' it keeps a single match for that customer number.
                supplier = If(os.FindObject(Of CustomersOrder)(CriteriaOperator.Parse("CustomerNumber='91002'")), os.CreateObject(Of CustomersOrder)())
                supplier.CustomerNumber = "91002"
                os.CommitChanges()
            End Using
            Import(app, window, "Import_Procucts")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim product = check.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber='P-91001'"))
                ' Group CS91 must have F91 as its parent, and the unit k91 and tariff 7's
                ' description must come through.
                Assert.Equal({"Csavar M6", "CS91", "F91", "k91", "Csavarok"}, {product.ShortName, product.ProductGroups.ShortName, CType(product.ProductGroups.Parent, ProductsGroups).ShortName, product.Units.ShortName, product.CustomsTariff.Description})
                Assert.Equal(120.0, product.ListPriceOutHUF)
                ' The supplier link is a CustomersOrderPriority row of the product; RowIndex 1
                ' corresponds to the only filled supplier column, Ügyfélszám_Beszállító1.
                Dim priority = check.FindObject(Of CustomersOrderPriority)(CriteriaOperator.Parse("Products.Oid=?", product.Oid))
                Assert.Equal(supplier.Oid, priority.CustomersOrder.Oid)
                Assert.Equal(1, priority.RowIndex)
                ' a product without a group falls under <Nincs>
                Assert.Equal("<Nincs>", check.FindObject(Of Products)(CriteriaOperator.Parse("ProductNumber='P-91002'")).ProductGroups.ShortName)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PersonsComeFromSqlPermissionWithTheirEmailsAlsoWhenLinkedToANewOrAnExistingUser()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Both persons share one tagged group. The first has Törölve 0 and the second null, and
        ' both must still be imported.
        Source("sql_Permission",
               "create table Személyzet (Név varchar(60), Cím varchar(60), Telefon varchar(20), Mobil varchar(20), Fax varchar(20), EMail varchar(60), Munkacsoport varchar(20), Munkakör varchar(20), Vonalkód varchar(20), UserName varchar(30), Törölve int)",
               "insert into Személyzet values ('Kovacs" & tag & " Anna', null, null, null, null, 'anna" & tag & "@example.com', 'HR" & tag & "', null, null, 'anna" & tag & "', 0), ('Szabo" & tag & " Bela', null, null, null, null, 'bela" & tag & "@example.com', 'HR" & tag & "', null, null, 'bela" & tag & "', null)")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' Bela's user stands already, without an e-mail; Anna's is made by the import
            Using os = TestDatabase.NewObjectSpace(app)
                ' The second person's user is stored beforehand under the same user name, so the
                ' import has to link to it rather than create another.
                Dim user = os.CreateObject(Of DevExpress.Persistent.BaseImpl.User)()
                user.UserName = "bela" & tag
                user.FirstName = "Bela"
                user.LastName = "Szabo" & tag
                os.CommitChanges()
            End Using
            ' run twice: the second run links the persons again to the group they share, which stays
            Import(app, window, "Import_HRPerson")
            Import(app, window, "Import_HRPerson")
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                ' The persons are looked up in the order of the name list, so the sequences below
                ' are compared position by position.
                Dim persons = {"Kovacs", "Szabo"}.Select(Function(n) check.FindObject(Of HRPerson)(CriteriaOperator.Parse("LastName=?", n & tag))).ToList()
                ' The first user is created by the import; the second is the one stored above.
                Assert.Equal({"anna" & tag, "bela" & tag}, persons.Select(Function(p) p.User.UserName))
                Assert.Equal({"anna" & tag & "@example.com", "bela" & tag & "@example.com"}, persons.Select(Function(p) p.Email))
                ' Assert.Single shows that the group was created only once over the two runs.
                Dim group = Assert.Single(check.GetObjects(Of HRGroups)(CriteriaOperator.Parse("ShortName=?", "HR" & tag)))
                ' Each person links to exactly that group and no other, so the rerun added no
                ' duplicate link.
                Assert.All(persons, Sub(p) Assert.Equal({group.Oid}, p.HRGroups.Select(Function(g) g.Oid)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LedgerVouchersOfTheDateRangeComeFromSqlCassaAsMixedDocuments()
        ' Vouchers 1 and 2 are dated today, 3 is dated today but has Feladásból 1, and 4 lies long
        ' before the range. Voucher 1 has rows of 1500 (debit cost 11, credit 12) and 300 (the
        ' reverse), and voucher 2 has one row of 700. Cost IDs 11 and 12 map to accounts 91711 and
        ' 91712.
        Source("sql_Cassa",
               "create table FKBizonylatok (ID int, ED datetime, Feladásból int)",
               String.Format("insert into FKBizonylatok values (1, '{0:yyyy-MM-dd}', 0), (2, '{0:yyyy-MM-dd}', 0), (3, '{0:yyyy-MM-dd}', 1), (4, '2001-01-01', 0)", Today),
               "create table FKTételek (BizonylatID int, KöltségIDTartozik int, KöltségIDKövetel int, Összeg decimal(18,2), DevizaÖsszeg decimal(18,2), Megjegyzés varchar(60))",
               "insert into FKTételek values (1, 11, 12, 1500, null, 'posta'), (1, 12, 11, 300, null, null), (2, 11, 12, 700, null, null), (3, 11, 12, 5, null, null)",
               "create table Költségek (ID int, Számlaszám varchar(10))",
               "insert into Költségek values (11, '91711'), (12, '91712')")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim company As CustomersFrom
            Using os = TestDatabase.NewObjectSpace(app)
                company = os.CreateObject(Of CustomersFrom)()
                ' A unique company name. The documents are later filtered by this company's Oid,
                ' which keeps them apart from other runs.
                company.Name = "SQL import " & Guid.NewGuid().ToString("N").Substring(0, 6)
                TestDatabase.Account(os, "91711")
                TestDatabase.Account(os, "91712")
                os.CommitChanges()
            End Using
            Import(app, window, "Import_GL", Sub(r)
                                                  ' The company is fetched into the record's own
                                                  ' session, because XPO does not allow a reference to
                                                  ' an object loaded in a different session.
                                                  r.CustomersFrom = r.Session.GetObjectByKey(Of CustomersFrom)(company.Oid)
                                                  ' Yesterday through today covers vouchers 1 to 3 by
                                                  ' date.
                                                  r.DateFrom = Today.AddDays(-1)
                                                  r.DateTo = Today
                                              End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                ' the voucher posted from elsewhere (Feladásból) and the one out of the range stay out
                Dim documents = New XPCollection(Of GLMixed)(check.Session, CriteriaOperator.Parse("CustomersFrom.Oid=?", company.Oid)).OrderBy(Function(d) d.DocumentNumber).ToList()
                Assert.Equal({"1", "2"}, documents.Select(Function(d) d.DocumentNumber))
                ' Sorting voucher 1's rows by amount, largest first, puts the 1500 row first for
                ' the account check.
                Dim rows = documents(0).GLRows.Cast(Of GLRows)().OrderByDescending(Function(r) r.AmountHUF).ToList()
                Assert.Equal({1500.0, 300.0}, rows.Select(Function(r) r.AmountHUF))
                ' The 1500 row debits cost 11, which is 91711, and credits cost 12, which is
                ' 91712, as given by KöltségIDTartozik and KöltségIDKövetel.
                Assert.Equal({"91711", "91712"}, {rows(0).DebitChartOfAccounts.AccountNumber, rows(0).CreditChartOfAccounts.AccountNumber})
                ' Voucher 2's ED date becomes the document's execution date.
                Assert.Equal(Today, documents(1).DateExecution)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub InvoicesNamedInTheKSZWorkbookComeFromSqlCassaAsDocuments()
        ' K plus six hex characters names the temp folder, the own company, the invoice numbers F
        ' and P plus the name, and the account 91 plus the name, keeping all of them unique for
        ' each run.
        Dim name As String = "K" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Invoice 9101 is numbered F plus the name with 1000 on cost 11, and invoice 9102 is P
        ' plus the name with 2500. Cost 11 maps to the account 91 plus the name. The script also
        ' creates the login user the import uses and grants it read access to sql_Cassa.
        Source("sql_Cassa",
               "create table Számlaössz (ID int, Bizonylatszám varchar(20), TD datetime, Ügyfélszám varchar(10))",
               "insert into Számlaössz values (9101, 'F" & name & "', '2024-03-01', null), (9102, 'P" & name & "', '2024-03-02', null)",
               "create table Számla (Bizonylatszám varchar(20), KöltségID int, Összeg decimal(18,2))",
               "insert into Számla values ('F" & name & "', 11, 1000), ('P" & name & "', 11, 2500)",
               "create table Költségek (ID int, Számlaszám varchar(10))",
               "insert into Költségek values (11, '91" & name & "')",
               "create user if not exists 'sa'@'localhost' identified by '<password>'",
               "grant select on sql_Cassa.* to 'sa'@'localhost'")
        ' the server the import names is this machine's (as run-win.sh sets it)
        Environment.SetEnvironmentVariable("ALRONIX_SQLCLIENT_SERVERS", "192.168.1.143,1777=127.0.0.1")
        ' and the password it logs on with (as run-win.sh sets it)
        Environment.SetEnvironmentVariable("ALRONIX_KSZ_SQLPASSWORD", "<password>")
        ' the workbook the import names, c:\data\fetools\R20110101.xls, in the folder it starts in: an F- row names an invoice by ID, a P- row by number
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), name, "c:", "data", "fetools")).Parent.Parent.Parent.FullName
        ' Creating the c:/data/fetools folders under temp/K… and going up three parents gives
        ' folder = temp/K…, so the workbook saved below sits at the import's fixed path relative
        ' to that folder.
        Dim book As New DevExpress.Spreadsheet.Workbook()
        book.Worksheets(0).Name = "Munkafüzet"
        ' Each entry is a cell address and a value, split at the single space. Row 2 names the F
        ' invoice by ID 9101 in column B, and row 3 names the P invoice by its number in column E.
        For Each cell In {"A1 Sor", "B1 Jel", "C1 Név", "E1 Bizonylat", "B2 F-9101", "C2 x", "B3 P-1", "C3 y", "E3 P" & name}
            book.Worksheets(0).Cells(cell.Split(" "c)(0)).SetValue(cell.Split(" "c)(1))
        Next
        book.SaveDocument(IO.Path.Combine(folder, "c:", "data", "fetools", "R20110101.xls"), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The own company is named after this run, and the account 91 plus the name is what
            ' source cost 11 maps to.
            os.CreateObject(Of CustomersFrom)().Name = name
            TestDatabase.Account(os, "91" & name)
            os.CommitChanges()
            Dim current As String = Environment.CurrentDirectory
            ' The import looks for its workbook relative to the current directory, so the test
            ' switches to the folder for the action and then restores the previous directory.
            Environment.CurrentDirectory = folder
            Run(Of XLSImportsVC)(window, app.CreateDetailView(os, "XLSImports_DetailView", True, os.CreateObject(Of XLSImports)()), "Import_XLS_KSZ")
            Environment.CurrentDirectory = current
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim documents = New XPCollection(Of GLAccounts)(check.Session, CriteriaOperator.Parse("DocumentNumber in (?, ?)", "F" & name, "P" & name)).OrderBy(Function(d) d.DocumentNumber).ToList()
                ' Each document must hold a single GL row carrying its invoice total: 1000 for the
                ' F invoice, found by ID, and 2500 for the P invoice, found by number.
                Assert.Equal({1000.0, 2500.0}, documents.Select(Function(d) d.GLRows.Cast(Of GLRows)().Single().AmountHUF))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SpecTranVouchersOfTheDateRangeComeFromSqlCassaAsCompensationDocuments()
        Dim name As String = "ST" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Cassa 5 is the desk whose comment is the run's name, and Cassa 6 is another desk. Sums
        ' L1 (800) and L2 (−300) fall today on desk 5, L3 lies long before the range, and L4
        ' belongs to desk 6. Cost 11 maps to the account named like the run.
        Source("sql_Cassa",
               "create table Cassa (Cassa int, Comment varchar(20))",
               "insert into Cassa values (5, '" & name & "'), (6, 'other')",
               "create table Cassa_Sum (Cassa int, Date datetime, LinkNumber varchar(20), TömbSorszám varchar(20), Összeg decimal(18,2), KöltségID int)",
               String.Format("insert into Cassa_Sum values (5, '{0:yyyy-MM-dd}', 'L1', null, 800, 11), (5, '{0:yyyy-MM-dd}', 'L2', null, -300, 11), (5, '2001-01-01', 'L3', null, 50, 11), (6, '{0:yyyy-MM-dd}', 'L4', null, 70, 11)", Today),
               "create table Költségek (ID int, Számlaszám varchar(10))",
               "insert into Költségek values (11, '" & name & "')")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            ' This desk carries the same ShortName as the source Cassa comment, is a
            ' special-transaction desk, and owns the account 38 plus the name, which the documents
            ' must debit.
            Dim desk = os.CreateObject(Of LiquidAssets)()
            desk.ShortName = name
            desk.LiquidAssetsType = eLiquidAssetsType.SpecialTransaction
            desk.ChartOfAccounts = TestDatabase.Account(os, "38" & name)
            TestDatabase.Account(os, name)
            Dim record = os.CreateObject(Of SQLImports)()
            record.SQLServer = "127.0.0.1"
            record.SQLUser = "root"
            record.SQLPassword = ""
            ' The company is created in the same object space; its Oid later selects the
            ' documents.
            record.CustomersFrom = os.CreateObject(Of CustomersFrom)()
            record.CustomersFrom.Name = name
            record.DateFrom = Today.AddDays(-1)
            record.DateTo = Today
            os.CommitChanges()
            ' the spec tran desk picked in the record's list of them, then Import spec tran.
            Dim view = app.CreateDetailView(os, "SQLImports_DetailView", True, record)
            window.SetView(view)
            ' The record's LiquidAssets_SpecTran item is a nested list view. Selecting the one
            ' desk with this run's name tells the import which desk to take.
            Dim desks = CType(view.FindItem("LiquidAssets_SpecTran"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            desks.SetSelection({desks.CollectionSource.List.Cast(Of LiquidAssets)().Single(Function(d) d.ShortName = name)})
            Run(Of SQLImportsVC)(window, view, "Import_SpecTran")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim documents = New XPCollection(Of GLCompensation)(check.Session, CriteriaOperator.Parse("CustomersFrom.Oid=?", record.CustomersFrom.Oid)).OrderBy(Function(d) d.DocumentNumber).ToList()
                ' Only L1 and L2 arrive: L3 is outside the date range and L4 belongs to the other
                ' desk.
                Assert.Equal({"L1", "L2"}, documents.Select(Function(d) d.DocumentNumber))
                ' The −300 sum arrives as 300, so the sign does not carry into AmountHUF.
                Assert.Equal({800.0, 300.0}, documents.Select(Function(d) d.GLRows.Cast(Of GLRows)().Single().AmountHUF))
                ' L1's single row debits the desk's 38 account.
                Assert.Equal(desk.ChartOfAccounts.Oid, documents(0).GLRows.Cast(Of GLRows)().Single().DebitChartOfAccounts.Oid)
            End Using
        End Using
    End Sub

    ''' <summary>Runs the import twice over the days from..till for a new own company, with the partner of the source's number (if any); returns the company.</summary>
    Private Shared Function ImportTwice(Of T As Customers)(ByVal app As XafApplication, ByVal window As Window, ByVal id As String, ByVal number As Integer, ByVal from As Date, ByVal till As Date) As CustomersFrom
        Dim company As CustomersFrom
        Using os = TestDatabase.NewObjectSpace(app)
            ' A partner of type T with the given number is created only for a positive number;
            ' passing 0 creates none.
            If number > 0 Then os.CreateObject(Of T)().CustomerNumber = number.ToString()
            company = os.CreateObject(Of CustomersFrom)()
            ' The company name joins the action id and the number, for example "Import_OrderOut
            ' 123456", and "… 0" when there is no partner.
            company.Name = id & " " & number
            os.CommitChanges()
        End Using
        ' Two passes, each on a new SQLImports record with the same company and range, so the
        ' caller can check that the second run added nothing.
        For pass = 1 To 2
            Import(app, window, id, Sub(r)
                                        r.CustomersFrom = r.Session.GetObjectByKey(Of CustomersFrom)(company.Oid)
                                        r.DateFrom = from
                                        r.DateTo = till
                                    End Sub)
        Next
        ' Callers filter their results by this company's Oid.
        Return company
    End Function

    <Fact>
    Public Sub LiquidAssetsComeFromSqlCassaOwnedByTheCompanyOfTheImportRecord()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Desk P plus the tag is type 0 with no bank account; desk B plus the tag is type 1 with
        ' account number 11773-tag. Both use cost 11, which maps to account 381, and CégSzám 1.
        Source("sql_Cassa",
               "create table Cassa (Comment varchar(20), Deviza varchar(3), Tipus int, KöltségID int, Bankszámlaszám varchar(30), CégSzám int)",
               "insert into Cassa values ('P" & tag & "', 'HUF', 0, 11, null, 1), ('B" & tag & "', 'HUF', 1, 11, '11773-" & tag & "', 1)",
               "create table Költségek (ID int, Számlaszám varchar(10))",
               "insert into Költségek values (11, '381')")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim company As CustomersFrom
            Using os = TestDatabase.NewObjectSpace(app)
                ' two companies; the record's is stored after the other
                os.CreateObject(Of CustomersFrom)().Name = "Other " & tag
                company = os.CreateObject(Of CustomersFrom)()
                ' A key that begins with ffffffff all but surely sorts after the other company's
                ' random key, so an import that took the first stored company instead of the
                ' record's would fail the checks.
                company.Oid = New Guid("ffffffff" & Guid.NewGuid().ToString("N").Substring(8))
                company.Name = "Cassa " & tag
                os.CommitChanges()
            End Using
            ' Only the company is set on the record; no date range is given.
            Import(app, window, "Import_LiquidAssets", Sub(r) r.CustomersFrom = r.Session.GetObjectByKey(Of CustomersFrom)(company.Oid))
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                For Each desk In {"P", "B"}
                    ' Both desks must be owned by the record's company, not by the other one.
                    Assert.Equal(company.Oid, check.FindObject(Of LiquidAssets)(CriteriaOperator.Parse("ShortName=?", desk & tag)).CustomerFrom.Oid)
                Next
                ' The bank desk's account number also becomes a CustomerBankAccounts row of that
                ' company.
                Assert.Equal(company.Oid, check.FindObject(Of CustomerBankAccounts)(CriteriaOperator.Parse("AccountNumber=?", "11773-" & tag)).Customers.Oid)
            End Using
            ' the import's connections to the source are closed (those the test made are dropped from their pool)
            MySqlConnector.MySqlConnection.ClearAllPools()
            ' Pooling=false keeps this checking connection out of the pool. Because it has no
            ' database, it is not counted in the db='sql_Cassa' query.
            Using c As New MySqlConnector.MySqlConnection("Server=127.0.0.1;User ID=root;Password=;Pooling=false")
                c.Open()
                Dim left As Object = Nothing
                ' Up to 20 polls 100 ms apart, about two seconds in all, give the server time to
                ' drop closed sessions.
                For i = 1 To 20
                    left = New MySqlConnector.MySqlCommand("select count(*) from information_schema.processlist where db='sql_Cassa'", c).ExecuteScalar()
                    If CLng(left) = 0 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                ' left holds the last count; anything other than 0 means a session on sql_Cassa
                ' stayed open.
                Assert.Equal(0L, CLng(left))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OrdersOutOfTheDateRangeComeFromSqlMainOncePerDocumentWithTheirOwnRowsAlsoOnARerun()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' A random six-digit supplier number keeps this run's orders apart from those of other
        ' runs.
        Dim number = New Random().Next(100000, 999999)
        ' order 1 of the supplier holds two documents; T1's line was closed late on the last day of the range
        Source("sql_Main",
               "create table Rendelés_Lezárt (Ügyfélszám int, RendSzám int, TömbSorszám varchar(20), Time datetime, Deviza varchar(3), Cikkszám varchar(20), ÁrS decimal(18,2), AES decimal(18,2), DÁrS decimal(18,2), DAES decimal(18,2), Rendelt decimal(18,2), Foglalt decimal(18,2), Megjött decimal(18,2))",
               String.Format("insert into Rendelés_Lezárt values ({0}, 1, 'T1{1}', '{2:yyyy-MM-dd} 10:00', 'HUF', 'A{1}', 100, 0, 0, 0, 2, 0, 0), ({0}, 1, 'T2{1}', '{3:yyyy-MM-dd}', 'HUF', 'B{1}', 50, 0, 0, 0, 3, 0, 0)", number, tag, Today, Today.AddDays(-1)))
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' The range is yesterday through today. T2, dated yesterday, and T1, at 10:00 today,
            ' both fall inside it, so the range's end must include its whole last day.
            Dim company = ImportTwice(Of CustomersOrder)(app, window, "Import_OrderOut", number, Today.AddDays(-1), Today)
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim headers = New XPCollection(Of OrderOutHeader)(check.Session, CriteriaOperator.Parse("CustomersFrom.Oid=?", company.Oid)).OrderBy(Function(h) h.DocumentNumber).ToList()
                Assert.Equal({"T1" & tag, "T2" & tag}, headers.Select(Function(h) h.DocumentNumber))
                ' The net totals are price times quantity: 100 × 2 = 200 for T1 and 50 × 3 = 150
                ' for T2.
                Assert.Equal({200.0, 150.0}, headers.Select(Function(h) h.TotalNettoHUF))
                ' Each header has one row after two runs: the rerun neither doubled the rows nor
                ' mixed them between documents.
                Assert.Equal({2.0, 3.0}, headers.Select(Function(h) h.OrderOutRows.Single().QTT))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CashBankCompensationAndSpecTranImportsWithNoDeskPickedInTheirListsImportNothing()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' None of these records has a desk selected in its list, so each action must finish
            ' without a dialog and without throwing.
            For Each id In {"Import_GCassa", "Import_GLBank", "Import_GCompensation", "Import_SpecTran"}
                Import(app, window, id)
            Next
            Assert.Empty(dialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub CirculationOfAMonthImportedAgainFromSqlMainKeepsItsTotal()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Invoice S1, dated 15 January of this year, has two lines of product C plus the tag in
        ' warehouse 1, with quantities 4 and 1. Warehouse 1 maps to storage type 7, named R plus
        ' the tag.
        Source("sql_Main",
               "create table Számlaössz (Bizonylatszám varchar(20), TD datetime)",
               String.Format("insert into Számlaössz values ('S1', '{0}-01-15')", Today.Year),
               "create table Számla_Bevétel (Bizonylatszám varchar(20), RaktáriSzám int, Cikkszám varchar(20), Mennyiség decimal(18,2))",
               "insert into Számla_Bevétel values ('S1', 1, 'C" & tag & "', 4), ('S1', 1, 'C" & tag & "', 1)",
               "create table Raktár_Új (RaktáriSzám int, Raktár int)",
               "insert into Raktár_Új values (1, 7)",
               "create table Raktár_Tipus (Raktár int, Megnevezés varchar(40))",
               "insert into Raktár_Tipus values (7, 'R" & tag & "')")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Using os = TestDatabase.NewObjectSpace(app)
                ' The storage and the product, which the import matches by name and by number, are
                ' created first.
                os.CreateObject(Of Storage)().ShortName = "R" & tag
                os.CreateObject(Of Products)().ProductNumber = "C" & tag
                os.CommitChanges()
            End Using
            ' January of the current year, run twice, with no partner.
            ImportTwice(Of Customers)(app, window, "Import_Circulation", 0, New Date(Today.Year, 1, 1), New Date(Today.Year, 1, 31))
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim circulation = Assert.Single(New XPCollection(Of StorageOutCirculation)(check.Session, CriteriaOperator.Parse("Products.ProductNumber=?", "C" & tag)).Cast(Of StorageOutCirculation)())
                ' 4 + 1 = 5 in January and in the total after two runs, so the rerun replaced the
                ' month's figure instead of adding up to 10. Assert.Single shows there is only one
                ' circulation row.
                Assert.Equal({5.0, 5.0}, {circulation.Month01, circulation.Total})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OrdersInImportedAgainFromSqlMainKeepTheirLines()
        ' One random number serves as the customer number, the order number M plus the number, and
        ' the product number P plus the number.
        Dim number = New Random().Next(100000, 999999)
        Source("sql_Main",
               "create table Megbízás_Új (DátumA datetime, MegbSzám varchar(20), Ügyfélszám int, Deviza varchar(3), MegbMode int)",
               String.Format("insert into Megbízás_Új values ('{0:yyyy-MM-dd}', 'M{1}', {1}, 'HUF', 1)", Today, number),
               "create table Megbízás_Alkatrész (MegbSzám varchar(20), Cikkszám varchar(20), Megjegyzés varchar(40), DAE decimal(18,2), AE decimal(18,2), Ár decimal(18,2), Kiírt decimal(18,2), Áfahiv varchar(5), DÁr decimal(18,2))",
               "insert into Megbízás_Alkatrész values ('M" & number & "', 'P" & number & "', 'line', 0, 0, 100, 2, null, 0)")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' the line's product stands (the order's parameters of other tests give each line its product's VAT)
            Using os = TestDatabase.NewObjectSpace(app)
                os.CreateObject(Of Products)().ProductNumber = "P" & number
                os.CommitChanges()
            End Using
            ' A partner of type Customers with that number, today only, run twice.
            ImportTwice(Of Customers)(app, window, "Import_OrderIn", number, Today, Today)
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim header = check.FindObject(Of OrderInHeader)(CriteriaOperator.Parse("DocumentNumber=?", "M" & number))
                ' Exactly the one line after two runs: the rerun kept it without doubling it.
                Assert.Equal({"line"}, header.OrderInRows.Cast(Of OrderInRows)().Select(Function(r) r.Description))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OffersComeFromSqlCassaAlsoWhenOneHasNoValidityDate()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Two register entries of type 3. The first has a null Mark02 and the second has a date
        ' there; Mark05 carries the names.
        Source("sql_Cassa",
               "create table IktatóRendszer (ID int, IktatóSzám varchar(20), ÜgyfélszámFrom int, ÜgyfélszámTo int, IktatóTipus int)",
               "insert into IktatóRendszer values (1, 'I1" & tag & "', null, null, 3), (2, 'I2" & tag & "', null, null, 3)",
               "create table Iktatás_Mark (ID int, ID_IktatóRendszer int, Mark01 varchar(40), Mark02 varchar(20), Mark03 varchar(20), Mark04 varchar(20), Mark05 varchar(40), Mark06 varchar(40), Mark07 varchar(20), Mark08 varchar(40), Mark09 varchar(40), Mark10 varchar(20), Mark11 varchar(20))",
               "insert into Iktatás_Mark values (1, 1, null, null, null, null, 'Alfa', null, null, null, null, null, null), (2, 2, null, '2024-05-31', null, null, 'Béta', null, null, null, null, null, null)")
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            ' Number 0, so no partner is created.
            Dim company = ImportTwice(Of Customers)(app, window, "Import_Offers", 0, Today, Today)
            Assert.Empty(dialogs.Messages)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim offers = New XPCollection(Of OfferAskIn)(check.Session, CriteriaOperator.Parse("CustomersFrom.Oid=?", company.Oid)).OrderBy(Function(o) o.DocumentNumber).ToList()
                ' Both offers arrive in document-number order, the first one despite its missing
                ' date.
                Assert.Equal({"Alfa", "Béta"}, offers.Select(Function(o) o.CustomersName))
                ' The second offer's validity date comes from its Mark02 value.
                Assert.Equal(New Date(2024, 5, 31), offers(1).DateValid)
            End Using
        End Using
    End Sub

    ''' <summary>A customer with its receivable account of the year in its GL parameters.</summary>
    Private Shared Function Customer(ByVal os As XPObjectSpace, ByVal name As String, ByVal account As String) As Customers
        ' The customer gets its own GL parameters, named like it, with one year row for the
        ' current year whose outgoing account has the given number. Nothing is committed here; the
        ' caller commits.
        Dim c = os.CreateObject(Of Customers)()
        c.Name = name
        c.CustomersGLParameters = os.CreateObject(Of CustomersGLParameters)()
        c.CustomersGLParameters.ShortName = name
        Dim year = os.CreateObject(Of CustomersGLParametersYear)()
        year.CustomersGLParameters = c.CustomersGLParameters
        year.AccountYear = Today.Year
        year.ChartOfAccountsOut = TestDatabase.Account(os, account)
        Return c
    End Function

    ''' <summary>Picks the object in the drop-down of the reference cell (column) of the list's row whose key column holds the key.</summary>
    Private Shared Sub PickInCell(ByVal view As DetailView, ByVal list As String, ByVal keyColumn As String, ByVal key As String, ByVal column As String, ByVal picked As DevExpress.Persistent.BaseImpl.BaseObject)
        ' Goes from the detail view item to its ListPropertyEditor's nested list view, and from
        ' there to the WinForms grid view that shows it.
        Dim grid = CType(CType(view.FindItem(list), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).GridView
        ' Focuses the row whose key column equals the key. Single fails if no row or more than one
        ' row matches, and key.Equals requires the cell to hold an equal String.
        grid.FocusedRowHandle = Enumerable.Range(0, grid.RowCount).Single(Function(i) key.Equals(grid.GetRowCellValue(i, keyColumn)))
        grid.FocusedColumn = grid.Columns(column)
        ' ShowEditor opens the focused cell's in-place editor, which is a LookupEdit for a
        ' reference column.
        grid.ShowEditor()
        Dim edit = CType(grid.ActiveEditor, DevExpress.ExpressApp.Win.Editors.LookupEdit)
        ' Opening the popup builds its form and the list of candidate objects.
        edit.ShowPopup()
        ' The object is matched by Oid because the popup lists instances from its own collection,
        ' not the instance passed in.
        edit.EditValue = edit.PopupForm.ListView.CollectionSource.List.Cast(Of DevExpress.Persistent.BaseImpl.BaseObject)().Single(Function(o) o.Oid = picked.Oid)
        ' Closing the popup leaves the picked value in the cell; the next save of the view stores
        ' it.
        edit.ClosePopup()
    End Sub

    <Fact>
    Public Sub CornerSheetWithItsNamesPickedInTheirListsBecomesInvoicesDebitingTheCashAndATMAccounts()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' A real 1000 × 800 form hosts the view, so its spreadsheet and grids are created and
        ' given a size.
        Using app = LoggedOnApplication(), form As New Windows.Forms.Form With {.Width = 1000, .Height = 800}
            Dim os = TestDatabase.NewObjectSpace(app)
            ' The buyer's receivable account is 313 plus the tag; the controlling objects 911 and
            ' 912 plus the tag each carry an account with the same number.
            Dim buyer = Customer(os, "Buyer " & tag, "313" & tag)
            Dim controlling = {"911", "912"}.Select(Function(n)
                                                       Dim c = os.CreateObject(Of Controlling)()
                                                       c.Name = n & tag
                                                       c.ChartOfAccounts = TestDatabase.Account(os, n & tag)
                                                       Return c
                                                   End Function).ToArray()
            ' A VAT of 18% with outgoing account 467 plus the tag; the sheet's lines use 1000 ×
            ' 18% = 180 and 2000 × 18% = 360.
            Dim vat = os.CreateObject(Of VAT)()
            vat.ShortName = "18%"
            vat.ChartOfAccountsOut = TestDatabase.Account(os, "467" & tag)
            Dim company = os.CreateObject(Of CustomersFrom)()
            company.Name = "Corner " & tag
            ' Cash and ATM customers with accounts 311 and 312 plus the tag, which the cash (KP)
            ' and card (BK) invoices must debit.
            Dim cash = Customer(os, "Cash " & tag, "311" & tag), atm = Customer(os, "ATM " & tag, "312" & tag)
            os.CommitChanges()
            ' a new corner with the day's sheet typed into its spreadsheet: a cash (KP) and a card (BK) invoice of a line each
            Dim corner = os.CreateObject(Of Corner)()
            corner.CustomersFrom = company
            corner.Customers_Cash = cash
            corner.Customers_ATM = atm
            Dim view = app.CreateDetailView(os, "Corner_DetailView", True, corner)
            ' TestDatabase.Show places the view in a window. CreateViewControl then makes its
            ' WinForms control, which is docked into the form before the form is shown.
            Dim window = TestDatabase.Show(app, view)
            Dim control = CType(DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy)), Windows.Forms.Control)
            control.Dock = Windows.Forms.DockStyle.Fill
            form.Controls.Add(control)
            form.Show()
            ' The spreadsheet is the ExcelCorner item's ExcelUserControl, and the cells are
            ' written to its active sheet.
            Dim sheet = CType(view.FindItem("ExcelCorner").Control, ExcelUserControl).FpSpreadControl.ActiveSheet
            ' Row 0 names the company and row 1 holds the column titles. Each invoice is a header
            ' row (number, name, R-Nr, three dates, quantity, FM, currency) followed by a line row
            ' with FM, VAT rate, net, VAT and gross.
            Dim rows = {New Object() {"Corner " & tag},
                        New Object() {"T.", "Számlaszám", "Megrendelő neve", "R-Nr", "Kelte", "Teljesítés", "Esedékes", "Mennyiség", "FM", "Áfakulcs", "Nettó", "ÁFA", "Bruttó"},
                        New Object() {Nothing, "KP-" & tag, "Anna " & tag, "R1" & tag, Today, Today, Today, 1, "KP", "HUF"},
                        New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "KP", "18", 1000, 180, 1180},
                        New Object() {Nothing, "BK-" & tag, "Béla " & tag, "R2" & tag, Today, Today, Today, 1, "BK", "HUF"},
                        New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "BK", "18", 2000, 360, 2360}}
            ' Values are written cell by cell by (row, column) index; the cells after a short
            ' row's end stay empty.
            For r = 0 To rows.Length - 1
                For c = 0 To rows(r).Length - 1
                    sheet.Cells(r, c).Value = rows(r)(c)
                Next
            Next
            ' The corner is saved before the name check and again after the picks, so each action
            ' works on stored data.
            Dim save = window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction
            save.DoExecute()
            ' The name check fills the InvoiceNameParameters and CustomerNameParameters lists that
            ' the picks below rely on; PickInCell fails if a row is missing.
            Run(Of CornerVC)(window, view, "aCheckName_Corner")
            ' each name's controlling, and Anna's customer, picked in the name lists' cells and saved
            PickInCell(view, "InvoiceNameParameters", "ShortName", "KP", "Controlling", controlling(0))
            PickInCell(view, "InvoiceNameParameters", "ShortName", "BK", "Controlling", controlling(1))
            PickInCell(view, "CustomerNameParameters", "CustomerNumber", "R1" & tag, "Customers", buyer)
            save.DoExecute()
            ' With the names resolved and saved, the GL documents are created from the sheet.
            Run(Of CornerVC)(window, view, "aCreateGLAccounts_Corner")
            Using check = TestDatabase.NewObjectSpace(app)
                ' The documents are found through ImportedOther, which holds the corner's Oid;
                ' ordered by number, the BK invoice comes before the KP invoice.
                Dim documents = New XPCollection(Of GLAccounts)(check.Session, CriteriaOperator.Parse("ImportedOther=?", corner.Oid)).OrderBy(Function(d) d.DocumentNumber).ToList()
                Assert.Equal({"BK-" & tag, "KP-" & tag}, documents.Select(Function(d) d.DocumentNumber))
                ' Only the KP invoice, whose R-Nr R1 plus the tag was linked to the buyer, names
                ' that customer.
                Assert.Equal(buyer.Oid, documents(1).Customers.Oid)
                ' each invoice's rows (net and VAT) debit the cash or ATM customer's account of the year; the net row credits its name's controlling
                For Each d In documents
                    ' documents(1) is the cash invoice (311, 911) and documents(0) is the card
                    ' invoice (312, 912).
                    Dim accounts = If(d Is documents(1), {"311", "911"}, {"312", "912"})
                    ' There must be exactly two rows, net and VAT, and both must debit the same
                    ' account. The null-conditional turns a missing debit into a mismatch instead
                    ' of an exception.
                    Assert.Equal({accounts(0) & tag, accounts(0) & tag}, d.GLRows.Select(Function(r) r.DebitChartOfAccounts?.AccountNumber))
                    ' One of the rows, the net row, must credit the controlling account of its
                    ' name.
                    Assert.Contains(accounts(1) & tag, d.GLRows.Select(Function(r) r.CreditChartOfAccounts.AccountNumber))
                Next
            End Using
        End Using
    End Sub
End Class
