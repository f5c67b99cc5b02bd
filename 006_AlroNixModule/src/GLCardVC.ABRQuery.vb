' Builds an aged-balance breakdown for the selected general-ledger card header in two passes. The
' first pass groups the card's rows by customer, partner type and connect info. For each group
' with a nonzero rounded balance it writes one detail record, filing the balance into a day-range
' bucket by how far the reference date is past the payment date of a matching account record. The
' second pass reads those committed details back, totals them per source, customer, partner type
' and account currency, and writes one summary row per group. Both passes report progress through
' the InitWork, DoWork and FinalWork events.
Imports System.Data.SqlClient
Imports System.Reflection
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Base

Partial Public Class GLCardVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Needs at least one selected object, and the first one must be a GLCardsHeader; any other
    ''' selected objects are ignored.
    ''' </summary>
    Private Sub aGLCardsQueryABRQuery_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLCardsQueryABRQuery.Execute
        Dim objectSpace As XPObjectSpace
        Dim unitWork As UnitOfWork
        objectSpace = CType(Me.Application.CreateObjectSpace(), XPObjectSpace)
        ' A separate UnitOfWork on the same data layer holds every delete and insert, so the two
        ' CommitChanges calls below are what persist the results.
        unitWork = New UnitOfWork(objectSpace.Session.DataLayer)

        ' The header is reloaded by Oid inside the unit of work so that new records referencing it
        ' belong to the same session as the header.
        Dim i_GLCardsHeader As GLCardsHeader = unitWork.GetObjectByKey(Of GLCardsHeader)(TryCast(Me.View.SelectedObjects(0), GLCardsHeader).Oid)
        Dim obj_CardAccount As GLAccounts = Nothing
        Dim obj_ABRQueryRowsDetail As ABRQueryRowsDetail = Nothing
        Dim obj_ABRQueryRows As ABRQueryRows = Nothing
        Dim i_BallanceHUF As Double = 0
        Dim db_DelayedDay As Int64 = 0
        Dim i_C As Int64 = 0

        ' Removes the detail and summary records from earlier runs, so running again replaces the
        ' results instead of adding to them; the deletions are persisted by the first commit.
        unitWork.Delete(i_GLCardsHeader.ABRQueryRowsDetail)
        unitWork.Delete(i_GLCardsHeader.ABRQueryRows)
        Dim pc As New XPQuery(Of GLCardsRows)(unitWork)

        ' Groups are keyed on the three partner fields of each card row's ledger row, with debit
        ' and credit summed per group in HUF.
        Dim qry_Groups = From _GLCardsRows In pc
               Where _GLCardsRows.GLCardsHeader.Oid = i_GLCardsHeader.Oid
            Group _GLCardsRows By _GLCardsRows.GLRows.Customer, _GLCardsRows.GLRows.PartnerType, _GLCardsRows.GLRows.ConnectInfo Into g = Group
            Select Customers = Customer, PartnerType, ConnectInfo,
                DebitAmountHUF = g.Sum(Function(inv) inv.DebitAmountHUF),
                CreditAmountHUF = g.Sum(Function(inv) inv.CreditAmountHUF)

        ' Count runs the grouping query once to size the progress range, and the loop then
        ' enumerates it again.
        RaiseEvent InitWork(1, 1, qry_Groups.Count())
        For Each Detail In qry_Groups
            RaiseEvent DoWork()
            ' Sign depends on the side: payables use credit minus debit, and others use debit
            ' minus credit. Each sum is rounded to whole units first. Example: for a receivable,
            ' debit 1000.5 rounds to 1001 and credit 400.4 to 400, giving 601.
            If Detail.PartnerType = ePartnerType.ePayabels Then
                i_BallanceHUF = Math.Round(Detail.CreditAmountHUF, 0, MidpointRounding.AwayFromZero) - Math.Round(Detail.DebitAmountHUF, 0, MidpointRounding.AwayFromZero)
            Else
                i_BallanceHUF = Math.Round(Detail.DebitAmountHUF, 0, MidpointRounding.AwayFromZero) - Math.Round(Detail.CreditAmountHUF, 0, MidpointRounding.AwayFromZero)
            End If

            ' Groups whose rounded balance is exactly zero produce no detail record.
            If i_BallanceHUF <> 0 Then
                obj_ABRQueryRowsDetail = New ABRQueryRowsDetail(unitWork)
                obj_ABRQueryRowsDetail.GLCardsHeader = i_GLCardsHeader
                obj_ABRQueryRowsDetail.BallanceHUF = i_BallanceHUF
                obj_ABRQueryRowsDetail.CustomersFrom = i_GLCardsHeader.CustomersFrom
                obj_ABRQueryRowsDetail.Customers = Detail.Customers
                obj_ABRQueryRowsDetail.PartnerType = Detail.PartnerType
                obj_ABRQueryRowsDetail.ConnectInfo = Detail.ConnectInfo

                ' Looks up the account record matching the header's source and the group's three
                ' keys; FindObject returns one match or Nothing.
                obj_CardAccount = unitWork.FindObject(Of GLAccounts)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=? and ConnectInfo=?", i_GLCardsHeader.CustomersFrom, Detail.Customers, Detail.PartnerType, Detail.ConnectInfo))

                ' Without a matching account there is no payment date to age against, so the whole
                ' balance is filed as open/liquid.
                If obj_CardAccount Is Nothing Then
                    obj_ABRQueryRowsDetail.D00_OpenLiquidHUF = i_BallanceHUF
                Else
                    obj_ABRQueryRowsDetail.AmountHUF = obj_CardAccount.AmountHUFBrutto
                    obj_ABRQueryRowsDetail.DateExecution = obj_CardAccount.DateExecution
                    obj_ABRQueryRowsDetail.DatePayment = obj_CardAccount.DatePayment
                    ' The reference date is the header's DateTo when it is not later than the
                    ' database server's current date; otherwise it is the server's current date.
                    ' DelayedDay counts days from the payment date to that reference, and it is
                    ' negative when payment is not yet due.
                    If i_GLCardsHeader.DateTo.Date <= GeneralFunction.GetSQLTime(objectSpace.Session).Date Then
                        db_DelayedDay = DateDiff(DateInterval.Day, obj_CardAccount.DatePayment.Date, i_GLCardsHeader.DateTo.Date)
                    Else
                        db_DelayedDay = DateDiff(DateInterval.Day, obj_CardAccount.DatePayment.Date, GeneralFunction.GetSQLTime(unitWork).Date)
                    End If
                    obj_ABRQueryRowsDetail.DelayedDay = db_DelayedDay

                    ' Select Case True takes the first true branch, and the ranges cover every
                    ' whole number, so each balance lands in exactly one bucket. Example: 40 days
                    ' fails the first three tests and matches 31–60, so the balance goes into
                    ' D04_031_060HUF; 0 or -5 days goes into NotExpired.
                    Select Case True
                        Case db_DelayedDay <= 0
                            obj_ABRQueryRowsDetail.D01_NotExpiredHUF = i_BallanceHUF
                        Case db_DelayedDay >= 1 AndAlso db_DelayedDay <= 15
                            obj_ABRQueryRowsDetail.D02_001_015HUF = i_BallanceHUF
                        Case db_DelayedDay >= 16 AndAlso db_DelayedDay <= 30
                            obj_ABRQueryRowsDetail.D03_016_030HUF = i_BallanceHUF
                        Case db_DelayedDay >= 31 AndAlso db_DelayedDay <= 60
                            obj_ABRQueryRowsDetail.D04_031_060HUF = i_BallanceHUF
                        Case db_DelayedDay >= 61 AndAlso db_DelayedDay <= 90
                            obj_ABRQueryRowsDetail.D05_061_090HUF = i_BallanceHUF
                        Case db_DelayedDay >= 91 AndAlso db_DelayedDay <= 150
                            obj_ABRQueryRowsDetail.D06_091_150HUF = i_BallanceHUF
                        Case db_DelayedDay >= 151 AndAlso db_DelayedDay <= 365
                            obj_ABRQueryRowsDetail.D07_151_365HUF = i_BallanceHUF
                        Case db_DelayedDay > 365
                            obj_ABRQueryRowsDetail.D08_OverOneYearHUF = i_BallanceHUF
                    End Select
                End If
            End If
        Next
        ' Commits the deletions and new details before the second query reads them back.
        unitWork.CommitChanges()
        RaiseEvent FinalWork()

        i_C = 0
        Dim pc2 As New XPQuery(Of ABRQueryRowsDetail)(unitWork)
        ' Summary groups add the account currency to the key and sum every bucket in both
        ' currencies, but the loop below copies only the HUF totals.
        Dim qry_Sums = From _PCI2 In pc2
           Where _PCI2.GLCardsHeader Is i_GLCardsHeader
           Group By _PCI2.CustomersFrom, _PCI2.Customers, _PCI2.PartnerType, _PCI2.CurrencyName_Account Into g = Group
           Order By CustomersFrom, Customers, PartnerType, CurrencyName_Account
           Select CustomersFrom, Customers, PartnerType, CurrencyName_Account,
            BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV),
            BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF),
            D00_OpenLiquidDEV = g.Sum(Function(inv) inv.D00_OpenLiquidDEV),
            D00_OpenLiquidHUF = g.Sum(Function(inv) inv.D00_OpenLiquidHUF),
            D02_001_015DEV = g.Sum(Function(inv) inv.D02_001_015DEV),
            D02_001_015HUF = g.Sum(Function(inv) inv.D02_001_015HUF),
            D03_016_030DEV = g.Sum(Function(inv) inv.D03_016_030DEV),
            D03_016_030HUF = g.Sum(Function(inv) inv.D03_016_030HUF),
            D04_031_060DEV = g.Sum(Function(inv) inv.D04_031_060DEV),
            D04_031_060HUF = g.Sum(Function(inv) inv.D04_031_060HUF),
            D05_061_090DEV = g.Sum(Function(inv) inv.D05_061_090DEV),
            D05_061_090HUF = g.Sum(Function(inv) inv.D05_061_090HUF),
            D06_091_150DEV = g.Sum(Function(inv) inv.D06_091_150DEV),
            D06_091_150HUF = g.Sum(Function(inv) inv.D06_091_150HUF),
            D07_151_365DEV = g.Sum(Function(inv) inv.D07_151_365DEV),
            D07_151_365HUF = g.Sum(Function(inv) inv.D07_151_365HUF),
            D01_NotExpiredHUF = g.Sum(Function(inv) inv.D01_NotExpiredHUF),
            D01_NotExpiredDEV = g.Sum(Function(inv) inv.D01_NotExpiredDEV),
            D08_OverOneYearHUF = g.Sum(Function(inv) inv.D08_OverOneYearHUF),
            D08_OverOneYearDEV = g.Sum(Function(inv) inv.D08_OverOneYearDEV)

        RaiseEvent InitWork(1, 1, qry_Sums.Count())
        For Each Detail In qry_Sums
            i_C += 1
            RaiseEvent DoWork()
            ' One summary row per group, linked to the same header so the next run's delete at the
            ' top removes it.
            obj_ABRQueryRows = New ABRQueryRows(unitWork)
            obj_ABRQueryRows.GLCardsHeader = i_GLCardsHeader
            obj_ABRQueryRows.BallanceHUF = Detail.BallanceHUF
            obj_ABRQueryRows.CurrencyName_Account = Detail.CurrencyName_Account
            obj_ABRQueryRows.Customers = Detail.Customers
            obj_ABRQueryRows.CustomersFrom = Detail.CustomersFrom
            obj_ABRQueryRows.PartnerType = Detail.PartnerType
            obj_ABRQueryRows.D00_OpenLiquidHUF = Detail.D00_OpenLiquidHUF
            obj_ABRQueryRows.D01_NotExpiredHUF = Detail.D01_NotExpiredHUF
            obj_ABRQueryRows.D02_001_015HUF = Detail.D02_001_015HUF
            obj_ABRQueryRows.D03_016_030HUF = Detail.D03_016_030HUF
            obj_ABRQueryRows.D04_031_060HUF = Detail.D04_031_060HUF
            obj_ABRQueryRows.D05_061_090HUF = Detail.D05_061_090HUF
            obj_ABRQueryRows.D06_091_150HUF = Detail.D06_091_150HUF
            obj_ABRQueryRows.D07_151_365HUF = Detail.D07_151_365HUF
            obj_ABRQueryRows.D08_OverOneYearHUF = Detail.D08_OverOneYearHUF
        Next
        ' Persists the summary rows, then FinalWork closes the second progress range.
        unitWork.CommitChanges()
        RaiseEvent FinalWork()
    End Sub

End Class
