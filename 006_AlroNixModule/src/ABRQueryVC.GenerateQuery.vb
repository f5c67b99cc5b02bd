' Builds an aging report of open balances for the selected ABRQueryHeader and stores it as
' ABRQueryRowsDetail and ABRQueryRows records. First it fills in empty GLHeader creation dates and
' deletes the header's earlier result rows. Then it groups PCIDetail records up to the header's
' close date and writes one detail row per group, with the balance placed in a bucket by days
' overdue. A second pass sums those detail rows per customer and currency into summary rows. All
' writes go through one UnitOfWork on the view's data layer, progress is reported through the
' InitWork, DoWork and FinalWork events, and the view is refreshed at the end.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Utils
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports System.Data.SqlClient
Imports DevExpress.Xpo.DB

Partial Public Class ABRQueryVC
    Inherits ViewController

    '30 Napon Belüli Lejáratlan Kintlévőségek + 30 pon Lejárt Kitlevöségek
    Private Sub aGenerateABRQuery_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aGenerateABRQuery.Execute
        ' The view's object space supplies the data layer for a separate UnitOfWork, and its
        ' session is used later for the database server time.
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim u As New UnitOfWork(os.Session.DataLayer)
        Dim actObj As ABRQueryHeader

        ' Counts processed groups in each pass; the commit step in both loops depends on it.
        Dim cc As Long = 0

        Dim xSQL As String = ""
        ' All three dialects run the same update; PostgreSQL needs quoted identifiers so that the
        ' mixed-case table and column names match.
        Select Case GLOBAL_SQLType
            Case eSQLType.MSSQL
                ' GLHeader rows without a creation date get their execution date.
                xSQL = "UPDATE  GLHeader Set  DateCreated = DateExecution   WHERE DateCreated Is NULL"
            Case eSQLType.MySQL
                xSQL = "UPDATE  GLHeader Set  DateCreated = DateExecution   WHERE DateCreated Is NULL"
            Case eSQLType.PostgreSQL
                xSQL = "UPDATE  ""GLHeader"" Set  ""DateCreated"" = ""DateExecution""   WHERE ""DateCreated"" Is NULL"
        End Select
        ' This update is executed and committed before the header is loaded, so it stays in place
        ' even if the method exits at the next check.
        u.ExecuteNonQuery(xSQL)
        u.CommitChanges()

        ' The header is reloaded by Oid inside the UnitOfWork so that the new rows and the header
        ' share one session. At least one object must be selected, and it must be an
        ' ABRQueryHeader.
        actObj = u.GetObjectByKey(Of ABRQueryHeader)(TryCast(View.SelectedObjects(0), ABRQueryHeader).Oid)
        If actObj Is Nothing Then Exit Sub

        ' Marks the header as changed in the UnitOfWork; it is saved by the next CommitChanges.
        actObj.Save()

        ' Deletes both result tables for this header before rebuilding them, so running the action
        ' again replaces the rows instead of adding a second set.
        Dim xprodrows As New XPCollection(Of ABRQueryRows)(u, CriteriaOperator.Parse("ABRQueryHeader=?", actObj))
        u.Delete(xprodrows)
        Dim xprodrowsdet As New XPCollection(Of ABRQueryRowsDetail)(u, CriteriaOperator.Parse("ABRQueryHeader=?", actObj))
        u.Delete(xprodrowsdet)

        Dim xpQCustomer = New XPQuery(Of ABRQueryCustomersFrom)(u)
        ' A deferred query of the CustomersFrom Oids linked to the header; the Contains filters
        ' below use it. If nothing is linked, no PCIDetail record matches.
        Dim customerFromOids = From iO In xpQCustomer Where (iO.ABRQueryHeader.Oid = actObj.Oid) Select iO.CustomersFrom.Oid

        Dim _qry = New XPQuery(Of PCIDetail)(u)
        Dim aRec As IQueryable(Of Object)
        ' The two branches differ only in which date is compared with the close date; the grouping
        ' and the sums are identical.
        If actObj.ABRQueryDateType = eABRQueryDateType.eFromDateExecution Then
            ' Keeps records executed on or before the close date that have both Customers and
            ' ConnectInfo, belong to a linked CustomersFrom and match the header's PartnerType.
            Dim qry = From iO In _qry Where (iO.DateExecution.Date <= actObj.DateClose.Date) And (iO.Customers IsNot Nothing) And (iO.ConnectInfo IsNot Nothing) And customerFromOids.Contains(iO.CustomersFrom.Oid) And
                                            iO.PartnerType = actObj.PartnerType

            ' Each group is one combination of CustomersFrom, Customers, PartnerType, account
            ' currency and ConnectInfo. Amounts and balances are summed, and the document number,
            ' registry number, payment date and execution date are the maximum within the group.
            aRec = From iO In qry
                   Group By iO.CustomersFrom, iO.Customers, iO.PartnerType, iO.CurrencyName_Account, iO.ConnectInfo Into g = Group
                   Order By PartnerType, CurrencyName_Account, CustomersFrom, Customers, ConnectInfo
         Select New With {.CustomersFrom = CustomersFrom, .Customers = Customers, .PartnerType = PartnerType, .ConnectInfo = ConnectInfo, .CurrencyName_Account = CurrencyName_Account,
                    .DocumentNumber = g.Max(Function(inv) inv.DocumentNumber), .RegistryNumber = g.Max(Function(inv) inv.RegistryNumber),
                            .AmountHUF = g.Sum(Function(inv) inv.AmountHUF_Account), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV_Account), .BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF), .BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV),
                            .DatePayment = g.Max(Function(inv) inv.DatePayment_Account), .DateExecution = g.Max(Function(inv) inv.DateExecution_Account)}
        Else
            ' Compares the creation date, or the execution date when the converted DateCreated
            ' value is empty, with the close date.
            Dim qry = From iO In _qry Where (If(String.IsNullOrEmpty(CStr(iO.DateCreated.Date)), iO.DateExecution.Date, iO.DateCreated.Date) <= actObj.DateClose.Date) And (iO.Customers IsNot Nothing) And (iO.ConnectInfo IsNot Nothing) And customerFromOids.Contains(iO.CustomersFrom.Oid) And
                                            iO.PartnerType = actObj.PartnerType

            aRec = From iO In qry
                   Group By iO.CustomersFrom, iO.Customers, iO.PartnerType, iO.CurrencyName_Account, iO.ConnectInfo Into g = Group
                   Order By PartnerType, CurrencyName_Account, CustomersFrom, Customers, ConnectInfo
         Select New With {.CustomersFrom = CustomersFrom, .Customers = Customers, .PartnerType = PartnerType, .ConnectInfo = ConnectInfo, .CurrencyName_Account = CurrencyName_Account,
                    .DocumentNumber = g.Max(Function(inv) inv.DocumentNumber), .RegistryNumber = g.Max(Function(inv) inv.RegistryNumber),
                            .AmountHUF = g.Sum(Function(inv) inv.AmountHUF_Account), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV_Account), .BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF), .BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV),
                            .DatePayment = g.Max(Function(inv) inv.DatePayment_Account), .DateExecution = g.Max(Function(inv) inv.DateExecution_Account)}
        End If

        ' Count runs the grouped query once to size the progress display, and the For Each below
        ' runs it again.
        RaiseEvent InitWork(1, 1, aRec.Count)
        For Each rec In aRec
            Dim mC As String = ""
            ' A group without an account currency gets an empty code, which sends it to the branch
            ' below.
            If rec.CurrencyName_Account Is Nothing Then mC = "" Else mC = rec.CurrencyName_Account.ShortName

            cc += 1
            ' Groups without a currency are stored whatever their balance. Balances and the HUF
            ' amount are rounded to 2 decimals, the open balance goes unrounded into the D00
            ' fields, and no delay or aging bucket is set.
            If mC = "" Then
                Dim aNew As New ABRQueryRowsDetail(u)
                aNew.ABRQueryHeader = actObj
                aNew.BallanceDEV = Math.Round(rec.BallanceDEV, 2, MidpointRounding.AwayFromZero)
                aNew.BallanceHUF = Math.Round(rec.BallanceHUF, 2, MidpointRounding.AwayFromZero)
                aNew.CustomersFrom = rec.CustomersFrom

                aNew.Customers = rec.Customers
                aNew.PartnerType = rec.PartnerType
                aNew.ConnectInfo = rec.ConnectInfo
                aNew.DocumentNumber = rec.DocumentNumber
                aNew.RegistryNumber = rec.RegistryNumber


                aNew.DateExecution = rec.DateExecution.Date
                aNew.DatePayment = rec.DatePayment.Date
                aNew.AmountHUF = Math.Round(rec.AmountHUF, 2, MidpointRounding.AwayFromZero)
                aNew.AmountDEV = rec.AmountDEV

                aNew.D00_OpenLiquidHUF = rec.BallanceHUF
                aNew.D00_OpenLiquidDEV = rec.BallanceDEV

            Else
                ' And binds tighter than Or, so a group with a currency is kept only when its
                ' relevant balance is nonzero. For HUF that is the HUF balance rounded to whole
                ' units, so 0.4 counts as zero. For other currencies it is the foreign balance
                ' rounded to 2 decimals, so 0.004 counts as zero.
                If (mC = "HUF") And (Math.Round(rec.BallanceHUF, 0, MidpointRounding.AwayFromZero) <> 0) Or (mC <> "HUF") And (Math.Round(rec.BallanceDEV, 2, MidpointRounding.AwayFromZero) <> 0) Then
                    Dim aNew As New ABRQueryRowsDetail(u)
                    aNew.ABRQueryHeader = actObj
                    aNew.BallanceDEV = rec.BallanceDEV
                    aNew.BallanceHUF = rec.BallanceHUF
                    aNew.CustomersFrom = rec.CustomersFrom

                    aNew.Customers = rec.Customers
                    aNew.PartnerType = rec.PartnerType
                    aNew.ConnectInfo = rec.ConnectInfo
                    aNew.DocumentNumber = rec.DocumentNumber
                    aNew.RegistryNumber = rec.RegistryNumber

                    aNew.DateExecution = rec.DateExecution.Date
                    aNew.DatePayment = rec.DatePayment.Date
                    aNew.CurrencyName_Account = rec.CurrencyName_Account
                    aNew.AmountHUF = rec.AmountHUF
                    aNew.AmountDEV = rec.AmountDEV

                    Dim daysLate As Long
                    ' Delay is counted from the group's latest payment date to the close date, or
                    ' to the database server's current date when the close date lies after it.
                    ' Example: a payment date 10 days before the close date gives 10 days.
                    If actObj.DateClose.Date <= GetSQLTime(os.Session).Date Then
                        daysLate = DateDiff(DateInterval.Day, rec.DatePayment.Date, actObj.DateClose.Date)
                    Else
                        daysLate = DateDiff(DateInterval.Day, rec.DatePayment.Date, GetSQLTime(os.Session).Date)
                    End If

                    aNew.DelayedDay = daysLate

                    ' The cases cover every Long value without overlap, so each kept row fills
                    ' exactly one bucket pair. A 10-day delay lands in 1 To 15, and a payment date
                    ' after the reference date gives a negative value, which is Not Expired.
                    Select Case daysLate
                        Case Is <= 0
                            aNew.D01_NotExpiredHUF = rec.BallanceHUF
                            aNew.D01_NotExpiredDEV = rec.BallanceDEV
                        Case 1 To 15
                            aNew.D02_001_015DEV = rec.BallanceDEV
                            aNew.D02_001_015HUF = rec.BallanceHUF
                        Case 16 To 30
                            aNew.D03_016_030DEV = rec.BallanceDEV
                            aNew.D03_016_030HUF = rec.BallanceHUF
                        Case 31 To 60
                            aNew.D04_031_060DEV = rec.BallanceDEV
                            aNew.D04_031_060HUF = rec.BallanceHUF
                        Case 61 To 90
                            aNew.D05_061_090DEV = rec.BallanceDEV
                            aNew.D05_061_090HUF = rec.BallanceHUF
                        Case 91 To 150
                            aNew.D06_091_150DEV = rec.BallanceDEV
                            aNew.D06_091_150HUF = rec.BallanceHUF
                        Case 151 To 365
                            aNew.D07_151_365DEV = rec.BallanceDEV
                            aNew.D07_151_365HUF = rec.BallanceHUF
                        Case Is > 365
                            aNew.D08_OverOneYearDEV = rec.BallanceDEV
                            aNew.D08_OverOneYearHUF = rec.BallanceHUF
                    End Select

                End If
            End If
            ' Commits the pending row after every group whose counter is not a multiple of 1000;
            ' the commit after the loop saves anything left.
            If cc Mod 1000 <> 0 Then u.CommitChanges()
            ' One DoWork per group matches the total passed to InitWork.
            RaiseEvent DoWork()
        Next


        ' The detail rows must be committed here, because the summary query below reads them back
        ' from the database.
        u.CommitChanges()
        RaiseEvent FinalWork()

        ' The counter is reused for the summary pass.
        cc = 0
        Dim xpDETAILCustomerGroup = New XPQuery(Of ABRQueryRowsDetail)(u)
        ' Regroups this header's detail rows without ConnectInfo, so one summary row merges all
        ' connections of a customer, partner type and currency. Every balance and bucket column is
        ' summed.
        Dim zrecDetail = From iO In xpDETAILCustomerGroup Where (iO.ABRQueryHeader Is actObj)
                         Group By iO.CustomersFrom, iO.Customers, iO.PartnerType, iO.CurrencyName_Account Into g = Group
                         Order By CustomersFrom, Customers, PartnerType, CurrencyName_Account
                         Select CustomersFrom, Customers, PartnerType, CurrencyName_Account,
                        BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV), BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF),
                        D00_OpenLiquidDEV = g.Sum(Function(inv) inv.D00_OpenLiquidDEV), D00_OpenLiquidHUF = g.Sum(Function(inv) inv.D00_OpenLiquidHUF),
                        D02_001_015DEV = g.Sum(Function(inv) inv.D02_001_015DEV), D02_001_015HUF = g.Sum(Function(inv) inv.D02_001_015HUF),
                        D03_016_030DEV = g.Sum(Function(inv) inv.D03_016_030DEV), D03_016_030HUF = g.Sum(Function(inv) inv.D03_016_030HUF),
                        D04_031_060DEV = g.Sum(Function(inv) inv.D04_031_060DEV), D04_031_060HUF = g.Sum(Function(inv) inv.D04_031_060HUF),
                        D05_061_090DEV = g.Sum(Function(inv) inv.D05_061_090DEV), D05_061_090HUF = g.Sum(Function(inv) inv.D05_061_090HUF),
                        D06_091_150DEV = g.Sum(Function(inv) inv.D06_091_150DEV), D06_091_150HUF = g.Sum(Function(inv) inv.D06_091_150HUF),
                        D07_151_365DEV = g.Sum(Function(inv) inv.D07_151_365DEV), D07_151_365HUF = g.Sum(Function(inv) inv.D07_151_365HUF),
                        D01_NotExpiredHUF = g.Sum(Function(inv) inv.D01_NotExpiredHUF), D01_NotExpiredDEV = g.Sum(Function(inv) inv.D01_NotExpiredDEV),
                        D08_OverOneYearHUF = g.Sum(Function(inv) inv.D08_OverOneYearHUF), D08_OverOneYearDEV = g.Sum(Function(inv) inv.D08_OverOneYearDEV)

        ' Count runs the summary query once for the progress total, and the loop below runs it
        ' again.
        RaiseEvent InitWork(1, 1, zrecDetail.Count())
        For Each rec In zrecDetail
            cc += 1
            RaiseEvent DoWork()

            ' Each summary group becomes one ABRQueryRows record linked to the header, holding the
            ' summed values unchanged.
            Dim aNew As New ABRQueryRows(u)
            aNew.ABRQueryHeader = actObj

            aNew.BallanceDEV = rec.BallanceDEV
            aNew.BallanceHUF = rec.BallanceHUF
            aNew.CurrencyName_Account = rec.CurrencyName_Account
            aNew.Customers = rec.Customers
            aNew.CustomersFrom = rec.CustomersFrom
            aNew.PartnerType = rec.PartnerType
            aNew.D00_OpenLiquidDEV = rec.D00_OpenLiquidDEV
            aNew.D00_OpenLiquidHUF = rec.D00_OpenLiquidHUF
            aNew.D01_NotExpiredDEV = rec.D01_NotExpiredDEV
            aNew.D01_NotExpiredHUF = rec.D01_NotExpiredHUF

            aNew.D02_001_015DEV = rec.D02_001_015DEV
            aNew.D02_001_015HUF = rec.D02_001_015HUF
            aNew.D03_016_030DEV = rec.D03_016_030DEV
            aNew.D03_016_030HUF = rec.D03_016_030HUF
            aNew.D04_031_060DEV = rec.D04_031_060DEV
            aNew.D04_031_060HUF = rec.D04_031_060HUF
            aNew.D05_061_090DEV = rec.D05_061_090DEV
            aNew.D05_061_090HUF = rec.D05_061_090HUF
            aNew.D06_091_150DEV = rec.D06_091_150DEV
            aNew.D06_091_150HUF = rec.D06_091_150HUF
            aNew.D07_151_365DEV = rec.D07_151_365DEV
            aNew.D07_151_365HUF = rec.D07_151_365HUF
            aNew.D08_OverOneYearDEV = rec.D08_OverOneYearDEV
            aNew.D08_OverOneYearHUF = rec.D08_OverOneYearHUF
            ' Same commit condition as the detail pass, followed by a final commit after the loop.
            If cc Mod 1000 <> 0 Then u.CommitChanges()
        Next

        u.CommitChanges()
        RaiseEvent FinalWork()

        ' The new rows were written through a separate UnitOfWork, so the view shows them only
        ' after a refresh, which runs only while the refresh action is enabled.
        If Frame.GetController(Of RefreshController)().RefreshAction.Enabled = True Then
            Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        End If
    End Sub

End Class
