' Rebuilds the per-account opening, period and closing balances of a trial balance header, plus
' its summary rows, from posted general ledger rows. Work runs in a private unit of work in a
' fixed order: old detail and summary rows are deleted, one empty detail row is created per
' chart-of-accounts entry of the header's year, and six grouped ledger queries then add or
' subtract their sums into those rows. Opening, period and closing figures are derived from the
' accumulated amounts, single-digit class rows are copied into summary rows, and all-zero detail
' rows are removed. Each phase reports progress through InitWork, DoWork and FinalWork events and
' then commits.
Imports AlroNix.[Module].Financials.General_Ledger
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering


Partial Public Class TrialBalanceVC
    Inherits ViewController

    ''' <summary>
    ''' Recomputes every figure of the given header. The header passed in is used only for its Oid;
    ''' all reads and writes go through a header reloaded into a new unit of work. The six query
    ''' phases must run in the order shown, because the derived columns are computed from totals
    ''' gathered by earlier phases.
    ''' </summary>
    Public Sub LoadTrialBalanceOpenClose(ByVal _ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace,
                                          ByVal _TrialBallanceHeader As TrialBalanceHeader)


        ' A separate unit of work on the same data layer keeps the rebuild apart from the caller's
        ' object space, so the caller's view sees the results only after it reloads.
        Dim uow As New DevExpress.Xpo.UnitOfWork(_ocur.Session.DataLayer)

        Dim DebitBallanceHUF491 As Double = 0.0
        Dim CreditBallanceHUF491 As Double = 0.0

        Dim DebitBallanceHUFOpen As Double = 0.0
        Dim CreditBallanceHUFOpen As Double = 0.0

        Dim DebitBallanceHUF As Double = 0.0
        Dim CreditBallanceHUF As Double = 0.0

        Dim DebitBallanceHUFClose As Double = 0.0
        Dim CreditBallanceHUFClose As Double = 0.0


        Dim _trial As TrialBalanceHeader

        ' Reloads the header inside the new unit of work so that objects created here can
        ' reference it and its TrialBalanceOpenClose association collection reflects rows created
        ' in this session.
        _trial = uow.GetObjectByKey(Of TrialBalanceHeader)(_TrialBallanceHeader.Oid)

        Dim _trialOpenClose As TrialBalanceOpenClose

        ' Selects every detail row tied to this header so the rebuild starts from an empty set;
        ' the deletion is saved together with the new rows at the first commit below.
        Dim _xpc_TrialBalance As XPCollection = New XPCollection(uow,
                                                                 GetType(TrialBalanceOpenClose),
                                                                 CriteriaOperator.Parse("TrialBalanceHeader.Oid=?",
                                                                                        _trial.Oid))

        ' Delete previous detual row 
        uow.Delete(_xpc_TrialBalance)

        ' Summary rows of the header are cleared the same way, because the summary phase near the
        ' end creates them again from scratch.
        Dim _xpc_SumTrialBalance As XPCollection = New XPCollection(uow,
                                                                    GetType(TrialBalanceSum),
                                                                    CriteriaOperator.Parse("TrialBalanceHeader.Oid=?",
                                                                                           _trial.Oid))
        ' Delete previous sum row 
        uow.Delete(_xpc_SumTrialBalance)

        Dim _trialSuum As TrialBalanceSum

        ' Running counters giving the detail rows and summary rows a 1-based display order in
        ' creation order.
        Dim _RowIndex As Long = 0                       ' long
        Dim _RowSum As Long = 0                         ' long

        ' The year is concatenated with a month-day suffix and converted to a Date using the
        ' current culture, giving 1 January of the DateFrom year; for example a DateFrom in March
        ' yields 1 January of that same year. This is the lower bound of the opening-balance
        ' window.
        Dim _CalculationBeginDateYear As Date = _trial.DateFrom.Year & "/01/01"
        ' The period window starts at the header's DateFrom; the opening window ends just before
        ' it.
        Dim _CalculationBeginDate As Date = _trial.DateFrom
        'Create detail rows

        Dim _xpc_ChartOfAccounts As XPCollection = New XPCollection(uow,
                                                                    GetType(ChartOfAccounts),
                                                                    CriteriaOperator.Parse("AccountYear=?",
                                                                                           _trial.DateFrom.Year))

        'rendezés
        _xpc_ChartOfAccounts.Sorting.Add(New SortProperty("AccountNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))

        ' Progress is reported as InitWork with the item count, one DoWork per item and FinalWork
        ' when the phase ends; every later phase follows the same pattern.
        RaiseEvent InitWork(1, 1, _xpc_ChartOfAccounts.Count)


        ' Accounts are visited in ascending AccountNumber order, so RowIndex follows the account
        ' order of the chart for the header's year.
        For Each _chartofAccounts As ChartOfAccounts In _xpc_ChartOfAccounts

            _RowIndex += 1

            RaiseEvent DoWork()

            ' Each chart entry gets one detail row with all amount columns zeroed; the later
            ' phases only add into these rows, so a ledger account with no matching chart entry
            ' contributes nothing.
            _trialOpenClose = New TrialBalanceOpenClose(uow)

            _trialOpenClose.RowIndex = _RowIndex
            _trialOpenClose.TrialBalanceHeader = _trial
            ' The header's CustomersFrom value is copied onto every detail row and later onto the
            ' summary rows.
            _trialOpenClose.CustomersForm = _trial.CustomersFrom
            _trialOpenClose.AccountNumber = _chartofAccounts.AccountNumber
            _trialOpenClose.CreditAmountHUF = 0.0
            _trialOpenClose.DebitAmountHUF = 0.0

            _trialOpenClose.ShortName = _chartofAccounts.Name

            _trialOpenClose.BallanceHUF = 0.0
            _trialOpenClose.BallanceHUF491 = 0.0
            _trialOpenClose.BallanceHUF491Open = 0.0

            _trialOpenClose.BallanceHUFClose = 0.0
            _trialOpenClose.BallanceHUFOpen = 0.0

        Next

        ' Commits the deletions and the new detail rows; from here on the header's
        ' TrialBalanceOpenClose collection holds the freshly created rows that the query phases
        ' update.
        uow.CommitChanges()

        RaiseEvent FinalWork()


        '---Eddigi tételek kerülnek számításra amiket már könyeltek

        ' A paramétere  T - TV - EV ( HUF )


        Dim _xpv_glrows As DevExpress.Xpo.XPQuery(Of GLRows) = New DevExpress.Xpo.XPQuery(Of GLRows)(uow)

        Dim _qGLRow_CreditBallanceHUF491 As IQueryable(Of Object)
        ' Every query has two variants: in header mode the date filter reads the ledger header's
        ' DateExecution, otherwise it reads the ledger row's own DateExecution.
        If _trial.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then

            ' Sums finalised ledger rows credited to account 491 and dated on 1 January of the
            ' calculation year, grouped by the debit-side account; the result is the portion of
            ' the 491 postings that feeds each account's 491 balance.
            _qGLRow_CreditBallanceHUF491 = From _glrows In _xpv_glrows
                                           Where _glrows.CreditChartOfAccounts.AccountNumber = "491" And
                                                 _glrows.GLHeader.IsEditable = False And
                                                 _glrows.GLHeader.DateExecution.Year = _CalculationBeginDateYear.Year And
                                                 _glrows.GLHeader.DateExecution.Month = 1 And
                                                 _glrows.GLHeader.DateExecution.Day = 1 And
                                                 _glrows.GLHeader IsNot Nothing And
                                                 _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                           Group By AccountNumber = _glrows.DebitChartOfAccounts.AccountNumber Into
                                              g = Group
                                           Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)

        Else
            ' Row-date variant of the same query: the year test reads the row's DateExecution,
            ' while the month and day tests still read the header's DateExecution.
            _qGLRow_CreditBallanceHUF491 = From _glrows In _xpv_glrows
                                           Where _glrows.CreditChartOfAccounts.AccountNumber = "491" And
                                                 _glrows.GLHeader.IsEditable = False And
                                                 _glrows.DateExecution.Year = _CalculationBeginDateYear.Year And
                                                 _glrows.GLHeader.DateExecution.Month = 1 And
                                                 _glrows.GLHeader.DateExecution.Day = 1 And
                                                 _glrows.GLHeader IsNot Nothing And
                                                 _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                           Group By AccountNumber = _glrows.DebitChartOfAccounts.AccountNumber Into
                                              g = Group
                                           Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)
        End If

        ' Count enumerates the query once to size the progress bar; the loop below enumerates it
        ' again.
        RaiseEvent InitWork(1, 1, _qGLRow_CreditBallanceHUF491.Count)

        For Each _glrows In _qGLRow_CreditBallanceHUF491

            RaiseEvent DoWork()

            ' Each grouped sum is matched against every detail row, so the work grows with result
            ' count times detail row count.
            For Each _openclose In _trial.TrialBalanceOpenClose

                If _glrows.AccountNumber IsNot Nothing Then

                    ' Prefix match: a detail row receives the sum when its account number equals
                    ' the same number of leading characters of the ledger account. For a ledger
                    ' account 3112, rows 3, 31, 311 and 3112 all match, so each sum rolls up into
                    ' every ancestor level; a ledger account shorter than the row's number never
                    ' matches. Sums are rounded to two decimals away from zero before adding, e.g.
                    ' 0.125 becomes 0.13.
                    If _openclose.AccountNumber = Mid(_glrows.AccountNumber, 1, Len(_openclose.AccountNumber)) Then
                        ' korrigálunn 
                        _openclose.BallanceHUF491 = _openclose.BallanceHUF491 + Math.Round(_glrows.AmountHUF, 2, MidpointRounding.AwayFromZero)

                    End If
                End If

            Next
        Next
        ' Saves the 491 credit totals before the next phase starts.
        uow.CommitTransaction()

        RaiseEvent FinalWork()


        Dim _qGLRow_DebitBallanceHUF491 As IQueryable(Of Object)

        If _trial.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
            ' Ledger rows debited to 491 in the calculation year, grouped by the credit-side
            ' account; this filter has no 1 January restriction, so any date in that year
            ' qualifies.
            _qGLRow_DebitBallanceHUF491 = From _glrows In _xpv_glrows
                                          Where _glrows.DebitChartOfAccounts.AccountNumber = "491" And
                                                _glrows.GLHeader.IsEditable = False And
                                                _glrows.GLHeader.DateExecution.Year = _CalculationBeginDateYear.Year And
                                                _glrows.GLHeader IsNot Nothing And
                                                _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                          Group By AccountNumber = _glrows.CreditChartOfAccounts.AccountNumber Into
                                             g = Group
                                          Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)
        Else

            ' Row-date variant: the year is taken from the ledger row's own DateExecution.
            _qGLRow_DebitBallanceHUF491 = From _glrows In _xpv_glrows
                                          Where _glrows.DebitChartOfAccounts.AccountNumber = "491" And
                                                _glrows.GLHeader.IsEditable = False And
                                                _glrows.DateExecution.Year = _CalculationBeginDateYear.Year And
                                                _glrows.GLHeader IsNot Nothing And
                                                _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                          Group By AccountNumber = _glrows.CreditChartOfAccounts.AccountNumber Into
                                             g = Group
                                          Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)
        End If


        ' Progress for the 491 debit phase.
        RaiseEvent InitWork(1, 1, _qGLRow_DebitBallanceHUF491.Count)

        For Each _glrows In _qGLRow_DebitBallanceHUF491

            RaiseEvent DoWork()

            For Each _openclose In _trial.TrialBalanceOpenClose

                If _glrows.AccountNumber IsNot Nothing Then

                    ' Same prefix roll-up as above, but the amount is subtracted, so
                    ' BallanceHUF491 ends as 491-credit sums minus 491-debit sums per account
                    ' tree.
                    If _openclose.AccountNumber = Mid(_glrows.AccountNumber, 1, Len(_openclose.AccountNumber)) Then
                        ' korrigálunn 
                        _openclose.BallanceHUF491 = _openclose.BallanceHUF491 - Math.Round(_glrows.AmountHUF, 2, MidpointRounding.AwayFromZero)

                    End If
                End If

            Next
        Next
        ' Saves the finished 491 balances.
        uow.CommitTransaction()

        RaiseEvent FinalWork()

        '-----Kezdő mérleg kiszámolása tetelneként - Open 
        ' Kitöltése T - TV - EV


        Dim _qGLRow_CreditBalanceHUFOpen As IQueryable(Of Object)
        ' Opening-balance phase: ledger rows touching 491 on neither side are excluded, since
        ' those were counted separately above.
        If _trial.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
            ' Sums finalised ledger rows dated from 1 January of the DateFrom year up to but not
            ' including DateFrom, grouped by debit account; if DateFrom itself is 1 January the
            ' window is empty and the opening part stays zero.
            _qGLRow_CreditBalanceHUFOpen = From _glrows In _xpv_glrows
                                           Where _glrows.DebitChartOfAccounts.AccountNumber <> "491" And
                                                 _glrows.CreditChartOfAccounts.AccountNumber <> "491" And
                                                 _glrows.GLHeader.IsEditable = False And
                                                 _glrows.GLHeader.DateExecution.Date >= _CalculationBeginDateYear.Date And
                                                 _glrows.GLHeader.DateExecution.Date < _trial.DateFrom.Date And
                                                 _glrows.GLHeader IsNot Nothing And
                                                 _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                           Group By AccountNumber = _glrows.DebitChartOfAccounts.AccountNumber Into
                                              g = Group
                                           Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)

        Else

            ' Row-date variant of the opening debit query with the same half-open window.
            _qGLRow_CreditBalanceHUFOpen = From _glrows In _xpv_glrows
                                           Where _glrows.DebitChartOfAccounts.AccountNumber <> "491" And
                                                         _glrows.CreditChartOfAccounts.AccountNumber <> "491" And
                                                         _glrows.GLHeader.IsEditable = False And
                                                         _glrows.DateExecution.Date >= _CalculationBeginDateYear.Date And
                                                         _glrows.DateExecution.Date < _trial.DateFrom.Date And
                                                         _glrows.GLHeader IsNot Nothing And
                                                         _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                           Group By AccountNumber = _glrows.DebitChartOfAccounts.AccountNumber Into
                                              g = Group
                                           Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)

        End If

        RaiseEvent InitWork(1, 1, _qGLRow_CreditBalanceHUFOpen.Count)

        For Each _glrows In _qGLRow_CreditBalanceHUFOpen

            RaiseEvent DoWork()

            For Each _openclose In _trial.TrialBalanceOpenClose

                If _glrows.AccountNumber IsNot Nothing Then

                    ' Debit-side sums increase BallanceHUFOpen for every matching prefix row.
                    If _openclose.AccountNumber = Mid(_glrows.AccountNumber, 1, Len(_openclose.AccountNumber)) Then
                        ' korrigálunn 
                        _openclose.BallanceHUFOpen =
                          _openclose.BallanceHUFOpen + Math.Round(_glrows.AmountHUF, 2, MidpointRounding.AwayFromZero)

                    End If
                End If

            Next
        Next
        uow.CommitTransaction()

        RaiseEvent FinalWork()

        ' Credit side of the same opening window, grouped by credit account and subtracted
        ' afterwards, so BallanceHUFOpen ends as debits minus credits before DateFrom.
        Dim _qGLRow_DebitBalanceHUFOpen As IQueryable(Of Object)
        If _trial.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
            _qGLRow_DebitBalanceHUFOpen = From _glrows In _xpv_glrows
                                          Where _glrows.DebitChartOfAccounts.AccountNumber <> "491" And
                                                _glrows.CreditChartOfAccounts.AccountNumber <> "491" And
                                                _glrows.GLHeader.IsEditable = False And
                                                _glrows.GLHeader.DateExecution.Date >= _CalculationBeginDateYear And
                                                _glrows.GLHeader.DateExecution.Date < _trial.DateFrom.Date And
                                                _glrows.GLHeader IsNot Nothing And
                                                _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                          Group By AccountNumber = _glrows.CreditChartOfAccounts.AccountNumber Into
                                             g = Group
                                          Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)
        Else

            ' Row-date variant of the opening credit query.
            _qGLRow_DebitBalanceHUFOpen = From _glrows In _xpv_glrows
                                          Where _glrows.DebitChartOfAccounts.AccountNumber <> "491" And
                                                _glrows.CreditChartOfAccounts.AccountNumber <> "491" And
                                                _glrows.GLHeader.IsEditable = False And
                                                _glrows.DateExecution.Date >= _CalculationBeginDateYear And
                                                _glrows.DateExecution.Date < _trial.DateFrom.Date And
                                                _glrows.GLHeader IsNot Nothing And
                                                _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                          Group By AccountNumber = _glrows.CreditChartOfAccounts.AccountNumber Into
                                             g = Group
                                          Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)

        End If

        RaiseEvent InitWork(1, 1, _qGLRow_DebitBalanceHUFOpen.Count)

        For Each _glrows In _qGLRow_DebitBalanceHUFOpen

            RaiseEvent DoWork()

            For Each _openclose In _trial.TrialBalanceOpenClose

                If _glrows.AccountNumber IsNot Nothing Then

                    ' Credit-side sums reduce BallanceHUFOpen, using the same prefix rule and
                    ' rounding as the other phases.
                    If _openclose.AccountNumber = Mid(_glrows.AccountNumber,
                                                      1, Len(_openclose.AccountNumber)) Then
                        ' korrigálunn 
                        _openclose.BallanceHUFOpen =
                           _openclose.BallanceHUFOpen - Math.Round(_glrows.AmountHUF, 2, MidpointRounding.AwayFromZero)

                    End If
                End If

            Next
        Next
        uow.CommitTransaction()

        RaiseEvent FinalWork()

        ' Opening balance = 491 balance + movements since 1 January; for example 491 balance 1000
        ' and opening movements -250 give BallanceHUF491Open 750.
        For Each _openclose As TrialBalanceOpenClose In _trial.TrialBalanceOpenClose
            ' These updates are not committed here; they are saved with the next phase's commit.
            _openclose.BallanceHUF491Open = _openclose.BallanceHUF491 + _openclose.BallanceHUFOpen
        Next

        ' Kitöltése T - TV - EV ---------------------------

        Dim _qGLRow_CreditBallanceHUF As IQueryable(Of Object)
        ' Period phase: non-491 ledger rows from DateFrom through the whole DateTo day, grouped by
        ' debit account, feed DebitAmountHUF.
        If _trial.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then

            ' DateTo.Date plus 1439 minutes is 23:59 on DateTo; because the left side is truncated
            ' to midnight, every row dated on DateTo passes, while the next day fails.
            _qGLRow_CreditBallanceHUF = From _glrows In _xpv_glrows
                                        Where _glrows.DebitChartOfAccounts.AccountNumber <> "491" And
                                              _glrows.CreditChartOfAccounts.AccountNumber <> "491" And
                                              _glrows.GLHeader.IsEditable = False And
                                              _glrows.GLHeader.DateExecution.Date >= _CalculationBeginDate.Date And
                                              _glrows.GLHeader.DateExecution.Date <=
                                                        DateAdd(DateInterval.Minute, 1439, _trial.DateTo.Date) And
                                              _glrows.GLHeader IsNot Nothing And
                                              _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                        Group By AccountNumber = _glrows.DebitChartOfAccounts.AccountNumber Into
                                           g = Group
                                        Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)

        Else

            ' Row-date variant of the period debit query.
            _qGLRow_CreditBallanceHUF = From _glrows In _xpv_glrows
                                        Where _glrows.DebitChartOfAccounts.AccountNumber <> "491" And
                                                         _glrows.CreditChartOfAccounts.AccountNumber <> "491" And
                                                         _glrows.GLHeader.IsEditable = False And
                                                         _glrows.DateExecution.Date >= _CalculationBeginDate.Date And
                                                         _glrows.DateExecution.Date <=
                                                            DateAdd(DateInterval.Minute, 1439, _trial.DateTo.Date) And
                                                         _glrows.GLHeader IsNot Nothing And
                                                         _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                        Group By AccountNumber = _glrows.DebitChartOfAccounts.AccountNumber Into
                                           g = Group
                                        Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)

        End If

        ' Progress for the period debit phase.
        RaiseEvent InitWork(1, 1, _qGLRow_CreditBallanceHUF.Count)

        For Each _glrows In _qGLRow_CreditBallanceHUF

            RaiseEvent DoWork()

            For Each _openclose In _trial.TrialBalanceOpenClose

                If _glrows.AccountNumber IsNot Nothing Then

                    ' Debit-side period sums add into DebitAmountHUF of each prefix-matching row.
                    If _openclose.AccountNumber = Mid(_glrows.AccountNumber, 1, Len(_openclose.AccountNumber)) Then
                        ' korrigálunn 

                        _openclose.DebitAmountHUF = _openclose.DebitAmountHUF +
                                                                 Math.Round(_glrows.AmountHUF, 2, MidpointRounding.AwayFromZero)

                    End If
                End If

            Next
        Next
        uow.CommitTransaction()

        RaiseEvent FinalWork()

        ' Credit side of the period window, grouped by credit account, feeding CreditAmountHUF.
        Dim _qGLRow_DebitBallanceHUF As IQueryable(Of Object)
        If _trial.GLReportDateExecutionMode = eDateExecutionMode.eHeader Then
            _qGLRow_DebitBallanceHUF = From _glrows In _xpv_glrows
                                       Where _glrows.DebitChartOfAccounts.AccountNumber <> "491" And
                                             _glrows.CreditChartOfAccounts.AccountNumber <> "491" And
                                             _glrows.GLHeader.IsEditable = False And
                                             _glrows.GLHeader.DateExecution.Date >= _CalculationBeginDate.Date And
                                             _glrows.GLHeader.DateExecution.Date <=
                                                    DateAdd(DateInterval.Minute, 1439, _trial.DateTo.Date) And
                                             _glrows.GLHeader IsNot Nothing And
                                             _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                       Group By AccountNumber = _glrows.CreditChartOfAccounts.AccountNumber Into
                                          g = Group
                                       Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)
        Else

            ' Row-date variant of the period credit query.
            _qGLRow_DebitBallanceHUF = From _glrows In _xpv_glrows
                                       Where _glrows.DebitChartOfAccounts.AccountNumber <> "491" And
                                                      _glrows.CreditChartOfAccounts.AccountNumber <> "491" And
                                                      _glrows.GLHeader.IsEditable = False And
                                                      _glrows.DateExecution.Date >= _CalculationBeginDate.Date And
                                                      _glrows.DateExecution.Date <=
                                                          DateAdd(DateInterval.Minute, 1439, _trial.DateTo.Date) And
                                                      _glrows.GLHeader IsNot Nothing And
                                                      _glrows.GLHeader.CustomersFrom.Oid = _trial.CustomersFrom.Oid
                                       Group By AccountNumber = _glrows.CreditChartOfAccounts.AccountNumber Into
                                          g = Group
                                       Select AccountNumber, AmountHUF = g.Sum(Function(inv) inv.AmountHUF)
        End If

        ' Progress for the period credit phase.
        RaiseEvent InitWork(1, 1, _qGLRow_DebitBallanceHUF.Count)

        For Each _glrows In _qGLRow_DebitBallanceHUF

            RaiseEvent DoWork()

            For Each _openclose In _trial.TrialBalanceOpenClose

                If _glrows.AccountNumber IsNot Nothing Then

                    ' Credit-side period sums add into CreditAmountHUF, so both amount columns
                    ' stay non-negative totals of their side when the ledger amounts are positive.
                    If _openclose.AccountNumber = Mid(_glrows.AccountNumber, 1, Len(_openclose.AccountNumber)) Then
                        ' korrigálunn 
                        _openclose.CreditAmountHUF = _openclose.CreditAmountHUF +
                                                                Math.Round(_glrows.AmountHUF, 2, MidpointRounding.AwayFromZero)

                    End If
                End If

            Next
        Next
        uow.CommitTransaction()

        RaiseEvent FinalWork()

        ' Derives the remaining columns from totals gathered above; these values are saved by the
        ' commit that follows the summary phase.
        For Each _openclose As TrialBalanceOpenClose In _trial.TrialBalanceOpenClose
            ' Period balance = debit minus credit; for example debit 500 and credit 200 give 300.
            _openclose.BallanceHUF = _openclose.DebitAmountHUF - _openclose.CreditAmountHUF
            ' Closing balance = opening balance (491 part included) + period balance; with an
            ' opening balance of 750 and 300 from the period, 1050.
            _openclose.BallanceHUFClose = _openclose.BallanceHUF491Open + _openclose.BallanceHUF

        Next

        ' Progress for the summary phase, sized by all detail rows even though only a few produce
        ' summary rows.
        RaiseEvent InitWork(1, 1, _trial.TrialBalanceOpenClose.Count)

        For Each _openclose As TrialBalanceOpenClose In _trial.TrialBalanceOpenClose

            RaiseEvent DoWork()

            ' Only detail rows whose account number is exactly one of the listed single digits
            ' produce a summary row; classes 6 and 7 and all longer numbers are skipped.
            Select Case _openclose.AccountNumber
                ' Because of the prefix roll-up, a single-digit row already holds the totals of
                ' every ledger account starting with that digit.
                Case "0", "1", "2", "3", "4", "5", "8", "9"


                    _RowSum += 1

                    _trialSuum = New TrialBalanceSum(uow)

                    _trialSuum.RowIndex = _RowSum

                    ' Classes 0 to 4 are tagged e1_4 and classes 5, 8 and 9 are tagged e5_9.
                    Select Case _openclose.AccountNumber
                        Case "0", "1", "2", "3", "4"
                            _trialSuum.AccountSum = eAccountSum.e1_4
                        Case "5", "8", "9"
                            _trialSuum.AccountSum = eAccountSum.e5_9
                    End Select
                    _trialSuum.AccountNumber = _openclose.AccountNumber
                    _trialSuum.BallanceHUF = _openclose.BallanceHUF
                    _trialSuum.BallanceHUFClose = _openclose.BallanceHUFClose
                    ' The summary's opening column takes the combined BallanceHUF491Open, not the
                    ' detail row's BallanceHUFOpen that excludes the 491 part.
                    _trialSuum.BallanceHUFOpen = _openclose.BallanceHUF491Open
                    _trialSuum.CreditAmountHUF = _openclose.CreditAmountHUF
                    _trialSuum.CustomersForm = _openclose.CustomersForm
                    _trialSuum.DebitAmountHUF = _openclose.DebitAmountHUF
                    _trialSuum.ShortName = _openclose.ShortName
                    _trialSuum.TrialBalanceHeader = _trial

            End Select
        Next


        ' Saves the new summary rows together with the derived balance columns of the detail rows.
        uow.CommitTransaction()

        RaiseEvent FinalWork()


        ' Selects detail rows whose seven amount columns are all zero; the criterion has no header
        ' condition, so matching rows of any header are selected.
        Dim _xpc_TrialBalanceOpenClose As XPCollection(Of TrialBalanceOpenClose) =
            New XPCollection(Of TrialBalanceOpenClose)(uow,
                                                       CriteriaOperator.Parse("BallanceHUF = 0 And BallanceHUF491 = 0 And BallanceHUF491Open = 0 And BallanceHUFClose = 0 And BallanceHUFOpen = 0 And CreditAmountHUF = 0 And DebitAmountHUF=0"))
        ' Delete previous detual row 
        uow.Delete(_xpc_TrialBalanceOpenClose)
        ' Saves the deletion of the all-zero rows.
        uow.CommitChanges()

        ' Hands the same unit of work, date range, customer and header Oid to the header's
        ' statistics routine as the final step.
        _trial.CreateGLRowsStatictics(uow, _trial.DateFrom, _trial.DateTo, _trial.CustomersFrom, _trial.Oid)


    End Sub


End Class
