''' <summary>
''' Database update and logon: the modules' updaters seed the SysAdmin user, roles, currencies and
''' number generators; the program logs SysAdmin on through the sign-in service's connection and
''' refuses a wrong password and a company the sign-in service does not know.
''' </summary>
Public Class LogonTests
    <Fact>
    Public Sub UpdateSeedsTheDatabase()
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Assert.NotNull(os.FindObject(Of DevExpress.Persistent.BaseImpl.User)(CriteriaOperator.Parse("UserName = 'SysAdmin'")))
            Assert.NotEmpty(os.GetObjects(Of DevExpress.Persistent.BaseImpl.Role)())
            Assert.NotEmpty(os.GetObjects(Of AlroNix.Module.CurrencyName)())
            Assert.NotEmpty(os.GetObjects(Of AlroNix.Module.NumberGenerator)())
        End Using
    End Sub

    ''' <summary>An update of the seeded database, run from a folder without the workbook, needs it not and adds no file data.</summary>
    <Fact>
    Public Sub UpdateOfASeededDatabaseNeedsNoWorkbookAndAddsNoFileData()
        Using app = TestDatabase.UpdatedApplication()
            Dim before = TestDatabase.NewObjectSpace(app).GetObjects(Of DevExpress.Persistent.BaseImpl.FileData)().Count
            Dim current As String = Environment.CurrentDirectory
            Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
            Try
                Call New DatabaseUpdater(app).Update()
            Finally
                Environment.CurrentDirectory = current
            End Try
            Assert.Equal(before, TestDatabase.NewObjectSpace(app).GetObjects(Of DevExpress.Persistent.BaseImpl.FileData)().Count)
        End Using
    End Sub

    <Fact>
    Public Sub SysAdminLogsOnAndWrongPasswordIsRefused()
        TestDatabase.UpdatedApplication().Dispose()
        TestDatabase.UseSignInService()
        Using app As AlroNixWindowsFormsApplication = AlroNixWindowsFormsApplication.CreateApplication()
            app.Setup()
            ' a company the sign-in service does not know is refused with the service's answer
            Dim unknown As New AlroNix.Module.ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "NO_SUCH_COMPANY"}
            Assert.Contains("404", Assert.Throws(Of Net.WebException)(Function() app.Logon(unknown)).Message)
            Dim wrong As New AlroNix.Module.ChangeLogon With {.UserName = "SysAdmin", .Password = "wrong", .Company = "ALRONIX_TEST"}
            Assert.Throws(Of DevExpress.ExpressApp.Security.AuthenticationException)(Function() app.Logon(wrong))
            Assert.True(app.Logon(New AlroNix.Module.ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "ALRONIX_TEST"}))
            Assert.Equal("SysAdmin", SecuritySystem.CurrentUserName)
            Assert.Equal(AlroNix.Module.eSQLType.MySQL, AlroNix.Module.GLOBAL_SQLType)
        End Using
    End Sub

    ''' <summary>A company id with an ampersand reaches the sign-in service whole, and its user logs on.</summary>
    <Fact>
    Public Sub CompanyWithAnAmpersandLogsOn()
        TestDatabase.UpdatedApplication().Dispose()
        TestDatabase.UseSignInService()
        Using app As AlroNixWindowsFormsApplication = AlroNixWindowsFormsApplication.CreateApplication()
            app.Setup()
            Assert.True(app.Logon(New AlroNix.Module.ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "A&B Test"}))
        End Using
    End Sub
End Class
