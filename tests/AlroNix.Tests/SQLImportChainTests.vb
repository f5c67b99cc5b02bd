Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module.Win

''' <summary>
''' The imports from the predecessor's SQL Server databases (SQLImportsVC on an SQLImports record's
''' detail view), reading source databases that each test makes in the test run's MariaDB.
''' </summary>
Public Class SQLImportChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    Public Sub New()
        dialogs.Messages.Clear()
    End Sub

    ''' <summary>Makes the source database anew with the statements' tables and rows.</summary>
    Private Shared Sub Source(ByVal database As String, ByVal ParamArray statements() As String)
        Using c As New MySqlConnector.MySqlConnection("Server=127.0.0.1;User ID=root;Password=")
            c.Open()
            For Each s In {"drop database if exists " & database, "create database " & database & " character set utf8mb4", "use " & database}.Concat(statements)
                Using cmd As New MySqlConnector.MySqlCommand(s, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Runs the import action on a new SQLImports record of this machine's MariaDB.</summary>
    Private Shared Sub Import(ByVal app As XafApplication, ByVal window As Window, ByVal id As String, Optional ByVal fill As Action(Of SQLImports) = Nothing)
        Dim os = TestDatabase.NewObjectSpace(app)
        Dim record = os.CreateObject(Of SQLImports)()
        record.SQLServer = "127.0.0.1"
        record.SQLUser = "root"
        record.SQLPassword = ""
        If fill IsNot Nothing Then fill(record)
        os.CommitChanges()
        Run(Of SQLImportsVC)(window, app.CreateDetailView(os, "SQLImports_DetailView", True, record), id)
    End Sub

    <Fact>
    Public Sub CustomersComeFromSqlMainAsCustomersAndSuppliers()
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
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Import(app, window, "Import_Customers")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim customer = check.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber='91001'"))
                Assert.IsNotType(Of CustomersOrder)(customer)
                Assert.Equal({"Alfa Kft", "Budapest", "Fő utca 1", "alfa@example.com"}, {customer.Name, customer.Address1.City, customer.Address1.Street, customer.Email})
                Assert.Equal(500000.0, customer.CreditlineAmountHUF)
                ' a customer ordered from (closed orders name it through its site) is a supplier
                Dim supplier = check.FindObject(Of CustomersOrder)(CriteriaOperator.Parse("CustomerNumber='91002'"))
                Assert.Equal({"Béta Zrt", "Szeged", ""}, {supplier.Name, supplier.Address1.City, supplier.Address1.Street})
                Assert.Equal(0.0, supplier.CreditlineAmountHUF)
            End Using
        End Using
    End Sub
End Class
