Imports DevExpress.ExpressApp.Xpo

''' <summary>
''' The rate difference of a foreign-currency bank document through the program's own controllers:
''' the bank's Generate rate diff run again replaces its rate-difference document.
''' </summary>
Public Class RateDiffChainTests
    Private ReadOnly dialogs As DialogCloser = TestDatabase.Dialogs

    <Fact>
    Public Sub RateDiffGeneratedAgainForTheBankReplacesItsDocument()
        Using app = LoggedOnApplication(), window = app.CreateWindow(TemplateContext.View, Nothing, False)
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim name = "R" & Guid.NewGuid().ToString("N").Substring(0, 9)
            Dim eur = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='EUR'"))
            Dim bank = os.CreateObject(Of LiquidAssets)()
            bank.ShortName = name
            bank.LiquidAssetsType = eLiquidAssetsType.NormalBank
            bank.CustomerFrom = os.CreateObject(Of CustomersFrom)()
            bank.CustomerFrom.FullName = name
            bank.CurrencyName = eur
            bank.ChartOfAccounts = Account(os, "384" & name)
            Dim customer = os.CreateObject(Of Customers)()
            customer.FullName = name
            Dim parameter = If(os.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1")), os.CreateObject(Of GLHeader_RateDiffParameter)())
            If Not parameter.GLHeader_RateDiffParameterYear.Cast(Of GLHeader_RateDiffParameterYear)().Any(Function(y) y.AccountYear = Today.Year) Then
                Dim year = os.CreateObject(Of GLHeader_RateDiffParameterYear)()
                year.GLHeader_RateDiffParameter = parameter
                year.AccountYear = Today.Year
                year.ChartOfAccounts_RateDiff_Win = Account(os, "976" & name)
                year.ChartOfAccounts_RateDiff_Loss = Account(os, "876" & name)
            End If
            Dim document = PaidAtAnotherRate(os, bank, customer, Account(os, "311" & name))
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "GLBank_DetailView", True, document)
            Run(Of GLBankVC)(window, view, "aGenerateGLBankRateDiff")
            Run(Of GLBankVC)(window, view, "aGenerateGLBankRateDiff")
            Using check = TestDatabase.NewObjectSpace(app)
                Dim link = check.GetObjectByKey(Of GLBank)(document.Oid).GLHeader_RateDiff
                Dim live = check.FindObject(Of GLMixed)(CriteriaOperator.Parse("Oid=?", link.Oid))
                Assert.NotNull(live)
                Assert.Equal(1000.0, live.GLRows.Cast(Of GLRows)().Single().AmountHUF)
            End Using
        End Using
    End Sub
End Class
