' Rebuilds the stored trial balance of one header from posted general-ledger rows, clearing
' earlier results first. One row is created for each chart-of-accounts entry of the header's year,
' with zero amounts. Grouped debit turnovers and grouped credit turnovers are then added to every
' row whose account number is a prefix of the posted account. Remainders are derived per row,
' class-level rows get a summary copy, rows left at zero are removed, and the header builds its
' ledger statistics. Progress is reported through the InitWork, DoWork and FinalWork events around
' each phase, and all writes go through one UnitOfWork committed after each phase.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Utils

Partial Public Class TrialBalanceVC
    Inherits ViewController

    ''' <summary>
    ''' The passed header only supplies its Oid. Everything is read and written through a private
    ''' UnitOfWork on the same data layer, so the caller's object space sees the new rows only after
    ''' it reloads. Nothing is returned; the results are persisted.
    ''' </summary>
    Public Sub LoadTrialBalanceNew(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal _TrialBallanceHeader As TrialBalanceHeader)
        Dim _TrialBalanceHeaderUwo As UnitOfWork = New UnitOfWork(_ocur.Session.DataLayer)
        Dim _TrialBalanceHeaderUow = _TrialBalanceHeaderUwo.GetObjectByKey(Of TrialBalanceHeader)(_TrialBallanceHeader.Oid)
        ' If no header with that Oid exists in the database, nothing is rebuilt.
        If _TrialBalanceHeaderUow Is Nothing Then
            Exit Sub
        End If
        Dim _ChartOfAccounts As ChartOfAccounts
        Dim _TrialBalance As TrialBalance
        Dim _TrialBalanceSum As TrialBalanceSum
        Dim counter As Long = 0
        Dim countersum As Long = 0

        ' Earlier TrialBalance and TrialBalanceSum rows of this header are deleted so that
        ' repeated runs do not add up. The deletion is written with the first commit below.
        Dim crTrialBalanceHeader = New XPCollection(_TrialBalanceHeaderUwo, GetType(TrialBalance), CriteriaOperator.Parse("TrialBalanceHeader.Oid=?", _TrialBalanceHeaderUow.Oid))
        _TrialBalanceHeaderUwo.Delete(crTrialBalanceHeader)
        Dim crTrialBalanceSumHeader = New XPCollection(_TrialBalanceHeaderUwo, GetType(TrialBalanceSum), CriteriaOperator.Parse("TrialBalanceHeader.Oid=?", _TrialBalanceHeaderUow.Oid))
        _TrialBalanceHeaderUwo.Delete(crTrialBalanceSumHeader)
        ' The account year is taken from DateFrom only, so a period crossing a year end still uses
        ' the first year's chart. Ascending account-number order fixes RowIndex, e.g. accounts
        ' "1", "11" and "112" get 1, 2 and 3.
        Dim _xpcChartOfAccounts = New XPCollection(_TrialBalanceHeaderUwo, GetType(ChartOfAccounts), CriteriaOperator.Parse("AccountYear=?", _TrialBalanceHeaderUow.DateFrom.Year))
        _xpcChartOfAccounts.Sorting.Add(New SortProperty("AccountNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))
        Dim _debitgroupedQuery As IQueryable(Of Object)
        Dim _xDebitQuery As XPQuery(Of GLRows)
        Dim _xDebitQueryJobNumber As XPQuery(Of TrialBalanceJobNumberObjects)
        Dim _creditgroupedQuery As IQueryable(Of Object)
        Dim _TrialBalances As XPCollection(Of TrialBalance)

        ' InitWork receives the number of items in the phase, DoWork fires once per item and
        ' FinalWork closes the phase. The same pattern repeats for the debit, credit and remainder
        ' phases.
        RaiseEvent InitWork(1, 1, _xpcChartOfAccounts.Count)
        For Each _ChartOfAccounts In _xpcChartOfAccounts
            counter = counter + 1
            RaiseEvent DoWork()
            ' Amounts start at zero because the debit and credit passes below only add to them.
            _TrialBalance = New TrialBalance(_TrialBalanceHeaderUwo)
            _TrialBalance.RowIndex = counter
            _TrialBalance.TrialBalanceHeader = _TrialBalanceHeaderUow
            _TrialBalance.CustomersForm = _TrialBalanceHeaderUow.CustomersFrom
            _TrialBalance.AccountNumber = _ChartOfAccounts.AccountNumber
            _TrialBalance.ChartOfAccounts = _ChartOfAccounts
            _TrialBalance.CreditAmountHUF = 0
            _TrialBalance.CreditRAmountHUF = 0
            _TrialBalance.DebitAmountHUF = 0
            _TrialBalance.DebitRAmountHUF = 0
            _TrialBalance.ShortName = _ChartOfAccounts.Name
        Next
        ' Persists the deletions and the empty rows before any amount is added.
        _TrialBalanceHeaderUwo.CommitChanges()

        RaiseEvent FinalWork()

        ' One LINQ-to-XPO query over GLRows serves both the debit and the credit pass; each pass
        ' builds its own grouped query from it.
        _xDebitQuery = New XPQuery(Of GLRows)(_TrialBalanceHeaderUwo)
        _xDebitQueryJobNumber = New XPQuery(Of TrialBalanceJobNumberObjects)(_TrialBalanceHeaderUwo)

        ' These are the Oids of the job-number objects linked to this header. They are used
        ' through Contains to keep only ledger rows booked to one of those jobs.
        Dim xJobNUmber = (From _TrialBalanceJobNumberObjects In _xDebitQueryJobNumber
               Where _TrialBalanceJobNumberObjects.TrialBalanceHeader.Oid = _TrialBalanceHeaderUow.Oid
               Select _TrialBalanceJobNumberObjects.JobNumberObjects.Oid)
        ' In header mode the period is checked against the ledger header's execution date;
        ' otherwise it is checked against each row's own execution date. Both bounds are inclusive
        ' and compare date parts only. Only rows that belong to the header's CustomersFrom and
        ' whose ledger header is no longer editable are counted.
        If _TrialBalanceHeaderUow.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
            ' The job filter applies only when the header lists at least one job number; with
            ' none, rows of all jobs are summed.
            If _TrialBalanceHeaderUow.TrialBalanceJobNumberObjects.Count > 0 Then
                ' Rows are grouped by the debit account's number, giving one AmountHUF and one
                ' AmountDEV sum per account. Only AmountHUF is used below.
                _debitgroupedQuery = (From _DebitQuery In _xDebitQuery
                  Where (_DebitQuery.GLHeader.CustomersFrom.Oid = _TrialBalanceHeaderUow.CustomersFrom.Oid And _DebitQuery.GLHeader.DateExecution.Date >= _TrialBalanceHeaderUow.DateFrom.Date And _DebitQuery.GLHeader.DateExecution.Date <= _TrialBalanceHeaderUow.DateTo.Date And xJobNUmber.Contains(_DebitQuery.JobNumberObjects.Oid) And _DebitQuery.GLHeader.IsEditable = False)
                  Group By AccountNumber = _DebitQuery.DebitChartOfAccounts.AccountNumber Into g = Group
                  Select New With {.AccountNumber = AccountNumber, .AmountHUF = g.Sum(Function(inv) inv.AmountHUF), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV)})
            Else
                _debitgroupedQuery = (From _DebitQuery In _xDebitQuery
                  Where (_DebitQuery.GLHeader.CustomersFrom.Oid = _TrialBalanceHeaderUow.CustomersFrom.Oid And _DebitQuery.GLHeader.DateExecution.Date >= _TrialBalanceHeaderUow.DateFrom.Date And _DebitQuery.GLHeader.DateExecution.Date <= _TrialBalanceHeaderUow.DateTo.Date And _DebitQuery.GLHeader.IsEditable = False)
                  Group By AccountNumber = _DebitQuery.DebitChartOfAccounts.AccountNumber Into g = Group
                  Select New With {.AccountNumber = AccountNumber, .AmountHUF = g.Sum(Function(inv) inv.AmountHUF), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV)})
            End If
        Else
            If _TrialBalanceHeaderUow.TrialBalanceJobNumberObjects.Count > 0 Then
                _debitgroupedQuery = (From _DebitQuery In _xDebitQuery
                  Where (_DebitQuery.GLHeader.CustomersFrom.Oid = _TrialBalanceHeaderUow.CustomersFrom.Oid And _DebitQuery.DateExecution.Date >= _TrialBalanceHeaderUow.DateFrom.Date And _DebitQuery.DateExecution.Date <= _TrialBalanceHeaderUow.DateTo.Date And xJobNUmber.Contains(_DebitQuery.JobNumberObjects.Oid) And _DebitQuery.GLHeader.IsEditable = False)
                  Group By AccountNumber = _DebitQuery.DebitChartOfAccounts.AccountNumber Into g = Group
                  Select New With {.AccountNumber = AccountNumber, .AmountHUF = g.Sum(Function(inv) inv.AmountHUF), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV)})
            Else
                _debitgroupedQuery = (From _DebitQuery In _xDebitQuery
                  Where (_DebitQuery.GLHeader.CustomersFrom.Oid = _TrialBalanceHeaderUow.CustomersFrom.Oid And _DebitQuery.DateExecution.Date >= _TrialBalanceHeaderUow.DateFrom.Date And _DebitQuery.DateExecution.Date <= _TrialBalanceHeaderUow.DateTo.Date And _DebitQuery.GLHeader.IsEditable = False)
                  Group By AccountNumber = _DebitQuery.DebitChartOfAccounts.AccountNumber Into g = Group
                  Select New With {.AccountNumber = AccountNumber, .AmountHUF = g.Sum(Function(inv) inv.AmountHUF), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV)})
            End If
        End If
        ' Count runs the grouped query once for the progress total, and the loop below runs it
        ' again.
        RaiseEvent InitWork(1, 1, _debitgroupedQuery.Count)
        ' The grouped queries are typed IQueryable(Of Object), so AccountNumber and AmountHUF on
        ' each group are read by late binding at run time.
        For Each _GLDebitrws In _debitgroupedQuery
            RaiseEvent DoWork()
            For Each _TrialBalance In _TrialBalanceHeaderUow.TrialBalance
                ' A group whose ledger rows have no debit account carries no account number and
                ' adds nothing.
                If _GLDebitrws.AccountNumber IsNot Nothing Then
                    ' A trial balance row matches when its account number equals the start of the
                    ' posted number, so one posting rolls up into every level. Example: a group
                    ' for "4661" adds to rows "4", "46", "466" and "4661" but not to "47". Mid
                    ' with a length beyond the string returns the whole string, so row "46612"
                    ' does not match "4661".
                    If _TrialBalance.AccountNumber = Mid(_GLDebitrws.AccountNumber, 1, Len(_TrialBalance.AccountNumber)) Then
                        ' Each group sum is rounded to two decimals, with halves going away from
                        ' zero, before it is added; e.g. 1234.125 becomes 1234.13 and -10.125
                        ' becomes -10.13.
                        _TrialBalance.DebitAmountHUF += Math.Round(_GLDebitrws.AmountHUF, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
            Next
        Next
        ' Stores the accumulated debit turnovers before the credit pass starts.
        _TrialBalanceHeaderUwo.CommitTransaction()

        RaiseEvent FinalWork()

        ' Creditul
        If _TrialBalanceHeaderUow.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
            ' The credit pass repeats the same four filter variants over the same ledger query. It
            ' groups by the credit account's number instead and adds to CreditAmountHUF by the
            ' same prefix rule, so any change to the debit filters needs the same change here.
            If _TrialBalanceHeaderUow.TrialBalanceJobNumberObjects.Count > 0 Then
                _creditgroupedQuery = (From _CreditQuery In _xDebitQuery
                  Where (_CreditQuery.GLHeader.CustomersFrom.Oid = _TrialBalanceHeaderUow.CustomersFrom.Oid And _CreditQuery.GLHeader.DateExecution.Date >= _TrialBalanceHeaderUow.DateFrom.Date And _CreditQuery.GLHeader.DateExecution.Date <= _TrialBalanceHeaderUow.DateTo.Date And xJobNUmber.Contains(_CreditQuery.JobNumberObjects.Oid) And _CreditQuery.GLHeader.IsEditable = False)
                  Group By AccountNumber = _CreditQuery.CreditChartOfAccounts.AccountNumber Into g = Group
                  Select New With {.AccountNumber = AccountNumber, .AmountHUF = g.Sum(Function(inv) inv.AmountHUF), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV)})
            Else
                _creditgroupedQuery = (From _CreditQuery In _xDebitQuery
                  Where (_CreditQuery.GLHeader.CustomersFrom.Oid = _TrialBalanceHeaderUow.CustomersFrom.Oid And _CreditQuery.GLHeader.DateExecution.Date >= _TrialBalanceHeaderUow.DateFrom.Date And _CreditQuery.GLHeader.DateExecution.Date <= _TrialBalanceHeaderUow.DateTo.Date And _CreditQuery.GLHeader.IsEditable = False)
                  Group By AccountNumber = _CreditQuery.CreditChartOfAccounts.AccountNumber Into g = Group
                  Select New With {.AccountNumber = AccountNumber, .AmountHUF = g.Sum(Function(inv) inv.AmountHUF), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV)})
            End If
        Else
            If _TrialBalanceHeaderUow.TrialBalanceJobNumberObjects.Count > 0 Then
                _creditgroupedQuery = (From _CreditQuery In _xDebitQuery
                                       Where (_CreditQuery.GLHeader.CustomersFrom.Oid = _TrialBalanceHeaderUow.CustomersFrom.Oid And _CreditQuery.DateExecution.Date >= _TrialBalanceHeaderUow.DateFrom.Date And _CreditQuery.DateExecution.Date <= _TrialBalanceHeaderUow.DateTo.Date And xJobNUmber.Contains(_CreditQuery.JobNumberObjects.Oid) And _CreditQuery.GLHeader.IsEditable = False)
                                       Group By AccountNumber = _CreditQuery.CreditChartOfAccounts.AccountNumber Into g = Group
                                       Select New With {.AccountNumber = AccountNumber, .AmountHUF = g.Sum(Function(inv) inv.AmountHUF), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV)})
            Else
                _creditgroupedQuery = (From _CreditQuery In _xDebitQuery
                                       Where (_CreditQuery.GLHeader.CustomersFrom.Oid = _TrialBalanceHeaderUow.CustomersFrom.Oid And _CreditQuery.DateExecution.Date >= _TrialBalanceHeaderUow.DateFrom.Date And _CreditQuery.DateExecution.Date <= _TrialBalanceHeaderUow.DateTo.Date And _CreditQuery.GLHeader.IsEditable = False)
                                       Group By AccountNumber = _CreditQuery.CreditChartOfAccounts.AccountNumber Into g = Group
                                       Select New With {.AccountNumber = AccountNumber, .AmountHUF = g.Sum(Function(inv) inv.AmountHUF), .AmountDEV = g.Sum(Function(inv) inv.AmountDEV)})
            End If
        End If
        RaiseEvent InitWork(1, 1, _creditgroupedQuery.Count)
        For Each _GLCreditrws In _creditgroupedQuery
            RaiseEvent DoWork()
            For Each _TrialBalance In _TrialBalanceHeaderUow.TrialBalance
                If _GLCreditrws.AccountNumber IsNot Nothing Then
                    If _TrialBalance.AccountNumber = Mid(_GLCreditrws.AccountNumber, 1, Len(_TrialBalance.AccountNumber)) Then
                        _TrialBalance.CreditAmountHUF += Math.Round(_GLCreditrws.AmountHUF, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
            Next
        Next
        ' Stores the credit turnovers so the remainder step reads both sides complete.
        _TrialBalanceHeaderUwo.CommitTransaction()

        RaiseEvent FinalWork()
        RaiseEvent InitWork(1, 1, _TrialBalanceHeaderUow.TrialBalance.Count)
        For Each _TrialBalance In _TrialBalanceHeaderUow.TrialBalance
            RaiseEvent DoWork()
            ' Only the larger side gets a remainder; the other stays at the zero set when the row
            ' was created. Example: debit 500 and credit 200 give DebitRAmountHUF 300 and
            ' CreditRAmountHUF 0, while equal turnovers leave both at 0.
            If _TrialBalance.DebitAmountHUF > _TrialBalance.CreditAmountHUF Then
                _TrialBalance.DebitRAmountHUF = _TrialBalance.DebitAmountHUF - _TrialBalance.CreditAmountHUF
            ElseIf _TrialBalance.DebitAmountHUF < _TrialBalance.CreditAmountHUF Then
                _TrialBalance.CreditRAmountHUF = _TrialBalance.CreditAmountHUF - _TrialBalance.DebitAmountHUF
            End If

            ' Only the single-digit account numbers listed here get a TrialBalanceSum row copying
            ' the row's turnovers. "6" and "7" are not listed, so no summary row is made for them.
            Select Case _TrialBalance.AccountNumber
                Case "0", "1", "2", "3", "4", "5", "8", "9"
                    countersum = countersum + 1
                    _TrialBalanceSum = New TrialBalanceSum(_TrialBalanceHeaderUwo)
                    _TrialBalanceSum.RowIndex = countersum
                    Select Case _TrialBalance.AccountNumber
                        ' Classes 0 to 4 fall into the e1_4 group, and 5, 8 and 9 fall into e5_9.
                        Case "0", "1", "2", "3", "4"
                            _TrialBalanceSum.AccountSum = eAccountSum.e1_4
                        Case "5", "8", "9"
                            _TrialBalanceSum.AccountSum = eAccountSum.e5_9
                    End Select
                    _TrialBalanceSum.AccountNumber = _TrialBalance.AccountNumber
                    _TrialBalanceSum.CreditAmountHUF = _TrialBalance.CreditAmountHUF
                    _TrialBalanceSum.CustomersForm = _TrialBalance.CustomersForm
                    _TrialBalanceSum.DebitAmountHUF = _TrialBalance.DebitAmountHUF
                    _TrialBalanceSum.ShortName = _TrialBalance.ShortName
                    _TrialBalanceSum.TrialBalanceHeader = _TrialBalanceHeaderUow
                    ' The closing balance is debit minus credit and may be negative, e.g. debit
                    ' 200 and credit 500 give -300.
                    _TrialBalanceSum.BallanceHUFClose = _TrialBalanceSum.DebitAmountHUF - _TrialBalanceSum.CreditAmountHUF
            End Select

        Next
        _TrialBalanceHeaderUwo.CommitChanges()
        RaiseEvent FinalWork()
        ' Rows with zero debit and credit turnover also have zero remainders, so this removes
        ' accounts with no matching posting in the period. Summary rows are of another type and
        ' are not affected.
        _TrialBalances = New XPCollection(Of TrialBalance)(_TrialBalanceHeaderUwo, CriteriaOperator.Parse("CreditAmountHUF = 0 And DebitAmountHUF = 0 And CreditRAmountHUF = 0 And CreditRAmountHUF = 0"))
        _TrialBalanceHeaderUwo.Delete(_TrialBalances)
        _TrialBalanceHeaderUwo.CommitChanges()
        ' Once the rows are saved, the header builds its ledger statistics for the same period,
        ' customer and header Oid through the same UnitOfWork.
        _TrialBalanceHeaderUow.CreateGLRowsStatictics(_TrialBalanceHeaderUwo, _TrialBalanceHeaderUow.DateFrom, _TrialBalanceHeaderUow.DateTo, _TrialBalanceHeaderUow.CustomersFrom, _TrialBalanceHeaderUow.Oid)

    End Sub

End Class
