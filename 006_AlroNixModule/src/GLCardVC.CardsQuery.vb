' Rebuilds the ledger card rows for the general-ledger card header selected in the view. It runs
' in a separate UnitOfWork, deletes the header's existing card rows and writes an opening-balance
' row from the posted rows dated between January 1 of the start date's year and the start date. It
' then copies each matching posted ledger row into a card row, keeping a running balance in HUF
' and in the DEV amount. The result is committed before the header builds its statistics, and the
' view is refreshed if refreshing is enabled. Progress events are raised before, during and after
' the row loop.
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering

Partial Public Class GLCardVC
    Inherits ViewController


    Private Sub aGLCardsQuery_Execute(sender As Object, e As Actions.SimpleActionExecuteEventArgs) Handles aGLCardsQuery.Execute
        ' The view's object space must be XPO-based, because its Session supplies both the data
        ' layer for the UnitOfWork and the session for the opening-balance queries.
        Dim os As Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, Xpo.XPObjectSpace)
        Using uow As New DevExpress.Xpo.UnitOfWork(os.Session.DataLayer)
        ' Only the first selected header is processed. It is reloaded into the UnitOfWork so that
        ' the new rows and the header belong to the same session.
        Dim hd = uow.GetObjectByKey(Of GLCardsHeader)(TryCast(Me.View.SelectedObjects(0), GLCardsHeader).Oid)
        Dim i As Long = 0
        Dim rowCriteria As String
        Dim grRow As GLRows
        Dim grc As GLCardsRows
        ' This is the first day of the year of DateFrom, used as the lower bound of the
        ' opening-balance period.
        Dim DateBallance As Date = CDate(Year(hd.DateFrom) & "/01/01")

        ' The old card rows are deleted in the same transaction that adds the new ones, so running
        ' the action again replaces the card instead of appending a second copy.
        Dim cXPcGDeleted As New DevExpress.Xpo.XPCollection(uow, GetType(GLCardsRows), CriteriaOperator.Parse("GLCardsHeader=?", hd))
        uow.Delete(cXPcGDeleted)

        ' The parameters bind in order: customer, DateFrom, the end bound, and the account number
        ' twice.
        rowCriteria = "GLHeader.CustomersFrom=? and (GLHeader.DateExecution >=? and GLHeader.DateExecution<?) "
        rowCriteria = rowCriteria & " and (AmountHUF<>0) and GLHeader.IsEditable=False"
        ' Rows posted to or from account 492 appear only when the header is marked IsClose, and
        ' rows on 491 appear only when it is marked IsOpen.
        If hd.IsClose = False Then rowCriteria = rowCriteria & " and (DebitChartOfAccounts.AccountNumber !='492' and CreditChartOfAccounts.AccountNumber != '492')"
        If hd.IsOpen = False Then rowCriteria = rowCriteria & " and (DebitChartOfAccounts.AccountNumber !='491' and CreditChartOfAccounts.AccountNumber != '491')"
        rowCriteria = rowCriteria & " and (DebitChartOfAccounts.AccountNumber = ? or CreditChartOfAccounts.AccountNumber = ?)"
        ' DateTo at 00:00 plus 1440 minutes is the start of the next day, so entries posted during
        ' the last day are included.
        Dim col_GLRows As New DevExpress.Xpo.XPCollection(uow, GetType(GLRows), CriteriaOperator.Parse(rowCriteria, hd.CustomersFrom, hd.DateFrom, DateAdd(DateInterval.Minute, 1440, hd.DateTo.Date), hd.ChartOfAccount.AccountNumber, hd.ChartOfAccount.AccountNumber))
        col_GLRows.Sorting.Clear()
        ' GetDate drops the time part. Within one day, rows are then ordered by InAmountHUF
        ' descending, then OutAmountHUF ascending, then document number.
        col_GLRows.Sorting.Add(New DevExpress.Xpo.SortProperty("GetDate(GLHeader.DateExecution)", DevExpress.Xpo.DB.SortingDirection.Ascending))
        col_GLRows.Sorting.Add(New DevExpress.Xpo.SortProperty("InAmountHUF", DevExpress.Xpo.DB.SortingDirection.Descending))
        col_GLRows.Sorting.Add(New DevExpress.Xpo.SortProperty("OutAmountHUF", DevExpress.Xpo.DB.SortingDirection.Ascending))
        col_GLRows.Sorting.Add(New DevExpress.Xpo.SortProperty("GLHeader.DocumentNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))


        Dim ballRul As Double = 0
        Dim ballCurrencyRul As Double = 0
        Dim rowindexern As Long = 0

        ' Unlike the row collection, the opening totals are queried through the view's session.
        ' They also do not use the AmountHUF<>0 filter or the 491/492 exclusions.
        Dim xpQ_glr = New DevExpress.Xpo.XPQuery(Of GLRows)(os.Session)
        Dim inValHUF, outValHUF As Double
        Dim inValDez, outValDez As Double
        inValHUF = 0
        inValDez = 0
        '###################
        'Nyitó tételek számítása
        '### Tartozki nyitó
        For Each _glrcred In From _glr In xpQ_glr Where (_glr.DebitChartOfAccounts.AccountNumber = hd.ChartOfAccount.AccountNumber) And _glr.GLHeader.IsEditable = False And _glr.GLHeader.DateExecution.Date >= DateBallance And _glr.GLHeader.DateExecution.Date < hd.DateFrom.Date _
                                                                                   And (_glr.GLHeader IsNot Nothing) And (_glr.GLHeader.CustomersFrom.Oid = hd.CustomersFrom.Oid) _
                                                                                   Group _glr By _glr.DebitChartOfAccounts.AccountNumber Into g = Group _
                                                                                   Select AmountHUF = g.Sum(Function(inv) inv.AmountHUF), AmountDEV = g.Sum(Function(inv) inv.AmountDEV)
            ' The grouping is by the single matching account number, so there is at most one group
            ' and the loop adds that one sum.
            inValHUF += _glrcred.AmountHUF
            inValDez += _glrcred.AmountDEV
        Next

        outValHUF = 0
        outValDez = 0
        ''###################
        ''Nyitó tételek számítása
        ''### Követel nyitó
        For Each _glrcred In From _glr In xpQ_glr Where (_glr.CreditChartOfAccounts.AccountNumber = hd.ChartOfAccount.AccountNumber) And _glr.GLHeader.IsEditable = False And _glr.GLHeader.DateExecution.Date >= DateBallance.Date And _glr.GLHeader.DateExecution.Date < hd.DateFrom.Date _
                                                                                   And (_glr.GLHeader.CustomersFrom.Oid = hd.CustomersFrom.Oid) _
                                                                                   Group _glr By _glr.CreditChartOfAccounts.AccountNumber Into g = Group _
                                                                                   Select AmountHUF = g.Sum(Function(inv) inv.AmountHUF), AmountDEV = g.Sum(Function(inv) inv.AmountDEV)
            outValHUF += _glrcred.AmountHUF
            outValDez += _glrcred.AmountDEV
        Next

        '############################
        'Nyitó összegek
        grc = New GLCardsRows(uow)
        grc.GLCardsHeader = hd
        grc.CustomersForm = hd.CustomersFrom
        grc.ShortNameFrom = hd.ChartOfAccount.Name
        grc.ShortNameTo = "NYITÓ"
        ' The opening balance is total debits minus total credits. For example, 1000 in and 300
        ' out gives a balance of 700.
        ballRul = ballRul + (inValHUF - outValHUF)
        ballCurrencyRul = ballCurrencyRul + (inValDez - outValDez)
        ' A positive net amount goes to the debit column and anything else to the credit column.
        ' Equal totals therefore set CreditAmountHUF to 0.
        If inValHUF > outValHUF Then
            grc.DebitAmountHUF = inValHUF - outValHUF
        Else
            grc.CreditAmountHUF = outValHUF - inValHUF
        End If
        If inValDez > outValDez Then
            grc.DebitAmountDEV = inValDez - outValDez
        Else
            grc.CreditAmountDEV = outValDez - inValDez
        End If
        grc.BallanceRulliringHUF = ballRul
        grc.BallanceRulliringDEV = ballCurrencyRul
        rowindexern = rowindexern + 1
        ' The opening row always gets RowIndex 1, and the posted rows follow from 2 upward in
        ' sorted order.
        grc.RowIndex = rowindexern
        grc.Note_Rows = "Nyitó : " & DateBallance.ToString & " - " & hd.DateFrom.ToString
        grc.Save()

        ' The progress range is sized to the collection count, and DoWork is raised once for each
        ' row in the loop.
        RaiseEvent InitWork(1, 1, col_GLRows.Count)


        For Each grRow In col_GLRows
            i = i + 1
            RaiseEvent DoWork()
            '############################
            'Tartozik tétel
            If grRow.DebitChartOfAccounts.AccountNumber = hd.ChartOfAccount.AccountNumber Then
                grc = New GLCardsRows(uow)
                grc.GLCardsHeader = hd
                grc.CustomersForm = hd.CustomersFrom
                grc.ShortNameFrom = hd.ChartOfAccount.Name
                grc.ShortNameTo = grRow.CreditChartOfAccounts.Name
                grc.DebitAmountHUF = grRow.AmountHUF
                grc.DebitAmountDEV = grRow.AmountDEV
                If grRow.AmountDEV = 0 Then
                    grc.CurrencyRate = 1
                Else
                    ' The rate is HUF per DEV unit, rounded to four decimal places. For example,
                    ' 39000 / 100 gives 390. Rows with no DEV amount get a rate of 1.
                    grc.CurrencyRate = Math.Round(grRow.AmountHUF / grRow.AmountDEV, 4, MidpointRounding.AwayFromZero)
                End If
                grc.Customers = grRow.Customer
                grc.ConnectionInfo = grRow.ConnectInfo
                grc.DateExecution = grRow.GLHeader.DateExecution
                ' Debit rows raise the running balance. The value stored on each card row is the
                ' balance after that row.
                ballRul = ballRul + grRow.AmountHUF
                ballCurrencyRul = ballCurrencyRul + grRow.AmountDEV
                grc.BallanceRulliringHUF = ballRul
                grc.BallanceRulliringDEV = ballCurrencyRul
                grc.DocumentNumber = grRow.GLHeader.DocumentNumber
                grc.Controlling = grRow.Controlling
                grc.UniqueObjects = grRow.UniqueObjects
                grc.JobNumberObjects = grRow.JobNumberObjects
                grc.CostHolder = grRow.CostHolder
                grc.CostPlace = grRow.CostPlace
                rowindexern = rowindexern + 1
                grc.RowIndex = rowindexern
                grc.Note_Rows = grRow.NoteRows
                ' Each card row keeps a reference to the ledger row it was copied from.
                grc.GLRows = grRow
                grc.Save()
                '###############################
                'Követel tétel
            ElseIf grRow.CreditChartOfAccounts.AccountNumber = hd.ChartOfAccount.AccountNumber Then
                grc = New GLCardsRows(uow)
                grc.GLCardsHeader = hd
                grc.CustomersForm = hd.CustomersFrom
                grc.ShortNameFrom = hd.ChartOfAccount.Name
                grc.ShortNameTo = grRow.DebitChartOfAccounts.Name
                grc.CreditAmountHUF = grRow.AmountHUF
                grc.CreditAmountDEV = grRow.AmountDEV
                If grRow.AmountDEV = 0 Then
                    grc.CurrencyRate = 1
                Else
                    grc.CurrencyRate = Math.Round(grRow.AmountHUF / grRow.AmountDEV, 4, MidpointRounding.AwayFromZero)
                End If
                grc.Customers = grRow.Customer
                grc.ConnectionInfo = grRow.ConnectInfo
                grc.DateExecution = grRow.GLHeader.DateExecution
                ' Credit rows lower the running balance, the reverse of the debit branch.
                ballRul = ballRul - grRow.AmountHUF
                ballCurrencyRul = ballCurrencyRul - grRow.AmountDEV
                grc.BallanceRulliringHUF = ballRul
                grc.BallanceRulliringDEV = ballCurrencyRul
                grc.DocumentNumber = grRow.GLHeader.DocumentNumber
                grc.Controlling = grRow.Controlling
                grc.UniqueObjects = grRow.UniqueObjects
                grc.JobNumberObjects = grRow.JobNumberObjects
                grc.CostHolder = grRow.CostHolder
                grc.CostPlace = grRow.CostPlace
                rowindexern = rowindexern + 1
                grc.RowIndex = rowindexern
                grc.Note_Rows = grRow.NoteRows
                grc.GLRows = grRow
                grc.Save()
            End If


        Next

        ' The deletions and all new card rows are saved together here. The statistics step below
        ' therefore runs after the new rows exist in the database.
        uow.CommitTransaction()
        hd.CreateGLRowsStatictics(uow, hd.DateFrom, hd.DateTo, hd.CustomersFrom, hd.Oid)
        RaiseEvent FinalWork()

        ' The view is refreshed only when the refresh action is enabled, so the newly created rows
        ' become visible.
        If Me.Frame.GetController(Of SystemModule.RefreshController)().RefreshAction.Enabled Then Me.Frame.GetController(Of SystemModule.RefreshController)().RefreshAction.DoExecute()
        End Using


    End Sub


End Class
