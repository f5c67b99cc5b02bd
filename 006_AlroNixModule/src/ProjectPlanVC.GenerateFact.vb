' Recomputes the actual ("fact") and contract-based HUF amounts of the selected project plan's
' rows from posted general-ledger lines and signed contract lines, and leaves the plan amount
' columns as they are. The action handler first zeroes the four fact and contract columns of the
' plan's rows with raw SQL. It then runs four grouped queries in turn: GL debit accounts, GL
' credit accounts, contracts with partner type 0 and contracts with partner type 1. Each group is
' matched to a ProjectPlanRows record by plan, account number, year, month and five analytic
' references; the record is created when none exists, and the group's amount is added to one of
' its columns. Progress events mark each phase, and a final SQL delete removes rows whose six
' amount columns are all zero.
Imports System.Runtime.CompilerServices
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils

Partial Public Class ProjectPlanVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Works on two sessions over one data layer. The object space's session runs the raw SQL
    ''' statements, while a separate UnitOfWork loads the plan, runs every LINQ query and holds
    ''' every row it creates or changes. Both are disposed in the Finally block whether or not a
    ''' step throws. With no Catch, an exception still propagates, and groups already committed stay
    ''' saved.
    ''' </summary>
    Private Sub aProjectPlanGenerateFact_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProjectPlanGenerateFact.Execute
        ' r is reassigned for every entry written, so it always refers to the row of the current
        ' group and account.
        Dim r As ProjectPlanRows
        Dim sqlstring As String
        Dim coa As ChartOfAccounts
        Dim CoaAccountNumber As String
        Dim Customer As Customers
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' The UnitOfWork shares the object space's data layer but is its own session, so the
        ' objects it loads are separate instances from any held by os.
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Try
        ' Re-fetches the first selected plan by its Oid inside uow so that the rows assigned to it
        ' below reference an object of the same session; only that first selected object is
        ' processed.
        Dim vp As ProjectPlan = uow.GetObjectByKey(Of ProjectPlan)(TryCast(View.SelectedObjects(0), ProjectPlan).Oid)
        ' PostgreSQL folds unquoted identifiers to lower case, so that branch double-quotes the
        ' table and column names to keep their mixed-case spelling; the other branch leaves them
        ' unquoted. Both take the table name from the ProjectPlanRows type name and inline the
        ' plan's Oid as a string literal.
        Select Case GeneralFunction.GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                sqlstring = "Update """ & GetType(ProjectPlanRows).Name & """ set "
                sqlstring &= " ""DebitAmountFactHUF""=0,""CreditAmountFactHUF""=0, "
                sqlstring &= " ""DebitAmountContractHUF""=0,""CreditAmountContractHUF""=0 "
                sqlstring &= " Where ""ProjectPlan""='" & vp.Oid.ToString() & "'"
            Case Else
                sqlstring = "Update " & GetType(ProjectPlanRows).Name & " set "
                sqlstring &= " DebitAmountFactHUF=0,CreditAmountFactHUF=0, "
                sqlstring &= " DebitAmountContractHUF=0,CreditAmountContractHUF=0 "
                sqlstring &= " Where ProjectPlan='" & vp.Oid.ToString() & "'"
        End Select
        ' Zeroing before the phases is what makes re-running the action repeatable. Every later
        ' step adds to these columns with +=, so without the reset each run would stack on the
        ' previous totals. DebitAmountPlanHUF and CreditAmountPlanHUF are not in the Set list, so
        ' planned figures survive.
        os.Session.ExecuteNonQuery(sqlstring)
        os.CommitChanges()
        ' CoaAccountNumber is shared by both contract phases and is overwritten for each group and
        ' each counter-entry.
        CoaAccountNumber = ""

        ' XPO translates the LINQ over this XPQuery into a server-side query; the same query
        ' source serves both GL phases.
        Dim GLRowsQuery As XPQuery(Of GLRows) = New XPQuery(Of GLRows)(uow)

        ' Selects GL lines whose header is not editable, whose execution date lies in the plan's
        ' range and whose header's CustomersFrom equals the plan's. Only dates are compared, with
        ' DateFrom inclusive and DateTo exclusive, so lines dated on DateTo itself are not
        ' counted. Lines are summed by AmountHUF per debit account number, year, month and the
        ' five analytic references, which together form exactly the key a ProjectPlanRows record
        ' is matched on.
        Dim SQLFact As IQueryable(Of Object) = From _glrows In GLRowsQuery
                                               Where _glrows.GLHeader.IsEditable = False And _glrows.GLHeader.DateExecution.Date >= vp.DateFrom.Date And _glrows.GLHeader.DateExecution.Date < vp.DateTo.Date And _glrows.GLHeader IsNot Nothing And
                                               (_glrows.GLHeader.CustomersFrom.Oid = vp.CustomersFrom.Oid)
                                               Group By _glrows.DebitChartOfAccounts.AccountNumber,
                                                        _glrows.GLHeader.DateExecution.Date.Year,
                                                        _glrows.GLHeader.DateExecution.Date.Month,
                                                        _glrows.Controlling,
                                                        _glrows.CostHolder,
                                                        _glrows.CostPlace,
                                                        _glrows.UniqueObjects,
                                                        _glrows.JobNumberObjects Into g = Group
                                               Select AccountNumber,
                                                      DateYear = Year,
                                                      DateMonth = Month,
                                                      Controlling,
                                                      CostHolder,
                                                      CostPlace,
                                                      UniqueObjects,
                                                      JobNumberObjects,
                                                      AmountNettoHUF = g.Sum(Function(inv) inv.AmountHUF)

        ' Count() runs the grouped query once to size the progress, and the For Each below runs it
        ' again to fetch the groups. InitWork gets that total, and DoWork is raised once per
        ' group.
        RaiseEvent InitWork(1, 1, SQLFact.Count())

        For Each ProjectPlanRow In SQLFact
            RaiseEvent DoWork()

            ' Builds a criteria string that identifies the target row. Values are inlined as
            ' literals: the Oid and account number are quoted, and year and month are written as
            ' numbers.
            sqlstring = " ProjectPlan.Oid='" & vp.Oid.ToString() & "' and AccountNumber='" & ProjectPlanRow.AccountNumber & "' and"
            sqlstring += " DateYear=" & ProjectPlanRow.DateYear & " and "
            sqlstring += " DateMonth=" & ProjectPlanRow.DateMonth & " and "

            ' A plain equality would not match a missing reference, so each of the five references
            ' uses isnull(...)=True when the group's value is Nothing. For example, a group with
            ' Controlling set and the other four empty yields Controlling.Oid='…' followed by four
            ' isnull(...)=True terms joined by and. The last term has no trailing and.
            If ProjectPlanRow.Controlling Is Nothing Then
                sqlstring += "isnull(Controlling)=True and "
            Else
                sqlstring += " Controlling.Oid='" & ProjectPlanRow.Controlling.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.CostHolder Is Nothing Then
                sqlstring += " isnull(CostHolder)=True and "
            Else
                sqlstring += " CostHolder.Oid='" & ProjectPlanRow.CostHolder.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.CostPlace Is Nothing Then
                sqlstring += " isnull(CostPlace)=True and "
            Else
                sqlstring += " CostPlace.Oid='" & ProjectPlanRow.CostPlace.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.UniqueObjects Is Nothing Then
                sqlstring += " isnull(UniqueObjects)=True and "
            Else
                sqlstring += " UniqueObjects.Oid='" & ProjectPlanRow.UniqueObjects.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.JobNumberObjects Is Nothing Then
                sqlstring += " isnull(JobNumberObjects)=True "
            Else
                sqlstring += " JobNumberObjects.Oid='" & ProjectPlanRow.JobNumberObjects.Oid.ToString() & "' "
            End If

            ' InTransaction makes the search also see objects created or changed in uow, so a row
            ' made earlier in this run is found again rather than created twice. Because the debit
            ' and credit phases share the key, a credit group whose account, period and references
            ' equal a debit group's lands in the same row.
            r = uow.FindObject(Of ProjectPlanRows)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse(sqlstring))

            ' No match means no row exists yet for this key in the plan, so a new one is created
            ' in uow and gets its key fields set below.
            If r Is Nothing Then
                r = New ProjectPlanRows(uow)
            End If

            r.ProjectPlan = vp
            ' The column was zeroed by the reset, or starts at zero on a new row, so after this
            ' phase it holds the debit total for its key.
            r.DebitAmountFactHUF += ProjectPlanRow.AmountNettoHUF

            ' Copies the account's name onto the row when an account with that number exists;
            ' otherwise the row keeps whatever name it had.
            coa = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", ProjectPlanRow.AccountNumber))
            If Not coa Is Nothing Then
                r.ChartOfAccountsName = coa.Name
            End If
            ' Writing the key fields again changes nothing on a found row, since the criteria
            ' matched these values, but it is what gives a newly created row its key.
            r.AccountNumber = ProjectPlanRow.AccountNumber
            r.Controlling = ProjectPlanRow.Controlling
            r.CostHolder = ProjectPlanRow.CostHolder
            r.DateYear = ProjectPlanRow.DateYear
            r.DateMonth = ProjectPlanRow.DateMonth
            r.JobNumberObjects = ProjectPlanRow.JobNumberObjects
            r.UniqueObjects = ProjectPlanRow.UniqueObjects
            ' Committing per group keeps each processed group saved even if a later group throws.
            uow.CommitTransaction()
        Next
        uow.CommitTransaction()
        '''Lekérdezzük a bevételeket
        RaiseEvent FinalWork()

        ' Uses the same filter as the debit phase but groups by the credit account, so each GL
        ' line adds its AmountHUF once under its debit account and once under its credit account.
        SQLFact = From _glrows In GLRowsQuery
                  Where _glrows.GLHeader.IsEditable = False And _glrows.GLHeader.DateExecution.Date >= vp.DateFrom.Date And _glrows.GLHeader.DateExecution.Date < vp.DateTo.Date And _glrows.GLHeader IsNot Nothing And
                  (_glrows.GLHeader.CustomersFrom.Oid = vp.CustomersFrom.Oid)
                  Group By _glrows.CreditChartOfAccounts.AccountNumber,
                           _glrows.GLHeader.DateExecution.Date.Year,
                           _glrows.GLHeader.DateExecution.Date.Month,
                           _glrows.Controlling,
                           _glrows.CostHolder,
                           _glrows.CostPlace,
                           _glrows.UniqueObjects,
                           _glrows.JobNumberObjects Into g = Group
                  Select AccountNumber,
                         DateYear = Year,
                         DateMonth = Month,
                         Controlling,
                         CostHolder,
                         CostPlace,
                         UniqueObjects,
                         JobNumberObjects,
                         AmountNettoHUF = g.Sum(Function(inv) inv.AmountHUF)

        ' Progress restarts with this phase's group count.
        RaiseEvent InitWork(1, 1, SQLFact.Count())
        For Each ProjectPlanRow In SQLFact
            RaiseEvent DoWork()

            sqlstring = " ProjectPlan.Oid='" & vp.Oid.ToString() & "' and AccountNumber='" & ProjectPlanRow.AccountNumber & "' and"
            sqlstring += " DateYear=" & ProjectPlanRow.DateYear & " and "
            sqlstring += " DateMonth=" & ProjectPlanRow.DateMonth & " and "

            If ProjectPlanRow.Controlling Is Nothing Then
                sqlstring += "isnull(Controlling)=True and "
            Else
                sqlstring += " Controlling.Oid='" & ProjectPlanRow.Controlling.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.CostHolder Is Nothing Then
                sqlstring += " isnull(CostHolder)=True and "
            Else
                sqlstring += " CostHolder.Oid='" & ProjectPlanRow.CostHolder.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.CostPlace Is Nothing Then
                sqlstring += " isnull(CostPlace)=True and "
            Else
                sqlstring += " CostPlace.Oid='" & ProjectPlanRow.CostPlace.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.UniqueObjects Is Nothing Then
                sqlstring += " isnull(UniqueObjects)=True and "
            Else
                sqlstring += " UniqueObjects.Oid='" & ProjectPlanRow.UniqueObjects.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.JobNumberObjects Is Nothing Then
                sqlstring += " isnull(JobNumberObjects)=True "
            Else
                sqlstring += " JobNumberObjects.Oid='" & ProjectPlanRow.JobNumberObjects.Oid.ToString() & "' "
            End If

            ' The row key is built the same way as in the debit phase, so credit totals join debit
            ' totals on shared rows.
            r = uow.FindObject(Of ProjectPlanRows)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse(sqlstring))

            If r Is Nothing Then
                r = New ProjectPlanRows(uow)
            End If

            r.ProjectPlan = vp
            ' Credit totals go to CreditAmountFactHUF, and the debit column filled by the first
            ' phase is left untouched on a shared row.
            r.CreditAmountFactHUF += ProjectPlanRow.AmountNettoHUF

            coa = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", ProjectPlanRow.AccountNumber))
            If Not coa Is Nothing Then
                r.ChartOfAccountsName = coa.Name
            End If
            r.AccountNumber = ProjectPlanRow.AccountNumber
            r.Controlling = ProjectPlanRow.Controlling
            r.CostHolder = ProjectPlanRow.CostHolder
            r.DateYear = ProjectPlanRow.DateYear
            r.DateMonth = ProjectPlanRow.DateMonth
            r.JobNumberObjects = ProjectPlanRow.JobNumberObjects
            r.UniqueObjects = ProjectPlanRow.UniqueObjects
            uow.CommitTransaction()
        Next
        uow.CommitTransaction()

        'Szerződés alapján
        RaiseEvent FinalWork()

        ' Contract lines are the source for both contract phases, which read from this one query
        ' source in uow.
        Dim ContractRowsQuery As XPQuery(Of ContractRows) = New XPQuery(Of ContractRows)(uow)

        ' Takes lines of signed contracts whose template has PartnerType 0, whose own execution
        ' date is in the plan's range (DateFrom inclusive, DateTo exclusive) and whose contract's
        ' CustomersFrom equals the plan's. The net amount per group is the sum of QTT times
        ' NettoPriceHUF; for example, 3 × 1000 plus 2 × 500 gives 4000. Grouping also by customer
        ' and VAT lets each group pick its customer account and VAT rate. These two are not in the
        ' row key, so several groups can add into the same row.
        SQLFact = From _ContractRows In ContractRowsQuery
                  Where _ContractRows.Contracts.State = State.Signed And _ContractRows.Contracts.ContractTemplate.PartnerType = 0 And _ContractRows.DateExecution.Date >= vp.DateFrom.Date And _ContractRows.DateExecution.Date < vp.DateTo.Date And _ContractRows.Contracts IsNot Nothing And
                  (_ContractRows.Contracts.CustomersFrom.Oid = vp.CustomersFrom.Oid)
                  Group By _ContractRows.DateExecution.Date.Year,
                           _ContractRows.DateExecution.Date.Month,
                           _ContractRows.Controlling,
                           _ContractRows.CostHolder,
                           _ContractRows.CostPlace,
                           _ContractRows.UniqueObjects,
                           _ContractRows.Contracts.Customers,
                           _ContractRows.VAT,
                           _ContractRows.JobNumberObjects Into g = Group
                  Select DateYear = Year,
                         DateMonth = Month,
                         Controlling,
                         CostHolder,
                         CostPlace,
                         UniqueObjects,
                         JobNumberObjects,
                         VAT,
                         Customers,
                         AmountNettoHUF = g.Sum(Function(inv) inv.QTT * inv.NettoPriceHUF)

        ' Each group may write up to three rows (customer, Controlling and VAT), but DoWork is
        ' raised once per group.
        RaiseEvent InitWork(1, 1, SQLFact.Count())
        For Each ProjectPlanRow In SQLFact
            RaiseEvent DoWork()

            ' The customer's GL parameters give the account for the group's year in eOut mode.
            ' That account takes the place of the GL account number used as part of the key in the
            ' fact phases.
            Customer = ProjectPlanRow.Customers

            coa = Customer.CustomersGLParameters.GetChartOfAccounts(ProjectPlanRow.DateYear, eVATMode.eOut)
            ' When no account is found, the number is cleared rather than left over from the
            ' previous group, because CoaAccountNumber keeps its value between iterations.
            If Not coa Is Nothing Then
                CoaAccountNumber = coa.AccountNumber
            Else
                CoaAccountNumber = ""
            End If

            ' The key uses the derived customer account instead of a grouped field; otherwise the
            ' criteria matches the fact phases term for term.
            sqlstring = " ProjectPlan.Oid='" & vp.Oid.ToString() & "' and AccountNumber='" & CoaAccountNumber & "' and"

            sqlstring += " DateYear=" & ProjectPlanRow.DateYear & " and "
            sqlstring += " DateMonth=" & ProjectPlanRow.DateMonth & " and "

            If ProjectPlanRow.Controlling Is Nothing Then
                sqlstring += "isnull(Controlling)=True and "
            Else
                sqlstring += " Controlling.Oid='" & ProjectPlanRow.Controlling.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.CostHolder Is Nothing Then
                sqlstring += " isnull(CostHolder)=True and "
            Else
                sqlstring += " CostHolder.Oid='" & ProjectPlanRow.CostHolder.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.CostPlace Is Nothing Then
                sqlstring += " isnull(CostPlace)=True and "
            Else
                sqlstring += " CostPlace.Oid='" & ProjectPlanRow.CostPlace.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.UniqueObjects Is Nothing Then
                sqlstring += " isnull(UniqueObjects)=True and "
            Else
                sqlstring += " UniqueObjects.Oid='" & ProjectPlanRow.UniqueObjects.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.JobNumberObjects Is Nothing Then
                sqlstring += " isnull(JobNumberObjects)=True "
            Else
                sqlstring += " JobNumberObjects.Oid='" & ProjectPlanRow.JobNumberObjects.Oid.ToString() & "' "
            End If

            r = uow.FindObject(Of ProjectPlanRows)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse(sqlstring))

            If r Is Nothing Then
                r = New ProjectPlanRows(uow)
            End If

            r.ProjectPlan = vp

            ' With a VAT, the customer side gets the gross amount: net times one plus KeyValue,
            ' rounded to whole units with halves going away from zero. A net of 1000 with a
            ' KeyValue of 0.27 gives 1270, and a net of 333 gives 422.91, booked as 423. Without a
            ' VAT, the net is added unchanged.
            Dim VAT As VAT = ProjectPlanRow.VAT
            If Not VAT Is Nothing Then
                r.DebitAmountContractHUF += Math.Round(ProjectPlanRow.AmountNettoHUF * (1 + VAT.KeyValue), 0, MidpointRounding.AwayFromZero)
            Else
                r.DebitAmountContractHUF += ProjectPlanRow.AmountNettoHUF
            End If

            ' The name lookup uses the derived account number, not a grouped field.
            coa = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", CoaAccountNumber))
            If Not coa Is Nothing Then
                r.ChartOfAccountsName = coa.Name
            End If
            r.AccountNumber = CoaAccountNumber
            r.Controlling = ProjectPlanRow.Controlling
            r.CostHolder = ProjectPlanRow.CostHolder
            r.DateYear = ProjectPlanRow.DateYear
            r.DateMonth = ProjectPlanRow.DateMonth
            r.JobNumberObjects = ProjectPlanRow.JobNumberObjects
            r.UniqueObjects = ProjectPlanRow.UniqueObjects
            ' The customer row is committed before the counter-entries below reuse r, coa,
            ' sqlstring and CoaAccountNumber for other rows.
            uow.CommitTransaction()

            'Terhelési számlákat itt nem generáljuk
            ' Credit referencia kontó
            ' ÁFA Credit
            Dim Controlling As Controlling = ProjectPlanRow.Controlling
            ' Counter-entries on the credit side: the net goes to the Controlling's account and
            ' the VAT share to the VAT's account, each in its own row with the same period and
            ' references. Each entry is skipped when the Controlling or VAT is missing or has no
            ' account for the year.
            If Not Controlling Is Nothing Then
                ' The Controlling supplies its account for the group's year; no row is written
                ' when it returns Nothing.
                coa = Controlling.GetChartOfAccounts(ProjectPlanRow.DateYear, False)
                If Not coa Is Nothing Then
                    CoaAccountNumber = coa.AccountNumber
                    ' CoaAccountNumber now holds the Controlling account, which replaces the
                    ' customer account in the key.
                    sqlstring = " ProjectPlan.Oid='" & vp.Oid.ToString() & "' and AccountNumber='" & CoaAccountNumber & "' and"
                    sqlstring += " DateYear=" & ProjectPlanRow.DateYear & " and "
                    sqlstring += " DateMonth=" & ProjectPlanRow.DateMonth & " and "

                    If ProjectPlanRow.Controlling Is Nothing Then
                        sqlstring += "isnull(Controlling)=True and "
                    Else
                        sqlstring += " Controlling.Oid='" & ProjectPlanRow.Controlling.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.CostHolder Is Nothing Then
                        sqlstring += " isnull(CostHolder)=True and "
                    Else
                        sqlstring += " CostHolder.Oid='" & ProjectPlanRow.CostHolder.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.CostPlace Is Nothing Then
                        sqlstring += " isnull(CostPlace)=True and "
                    Else
                        sqlstring += " CostPlace.Oid='" & ProjectPlanRow.CostPlace.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.UniqueObjects Is Nothing Then
                        sqlstring += " isnull(UniqueObjects)=True and "
                    Else
                        sqlstring += " UniqueObjects.Oid='" & ProjectPlanRow.UniqueObjects.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.JobNumberObjects Is Nothing Then
                        sqlstring += " isnull(JobNumberObjects)=True "
                    Else
                        sqlstring += " JobNumberObjects.Oid='" & ProjectPlanRow.JobNumberObjects.Oid.ToString() & "' "
                    End If

                    ' If the Controlling's account equals one already used for this period and
                    ' these references, whether in a fact phase or an earlier group, the amount
                    ' joins that row.
                    r = uow.FindObject(Of ProjectPlanRows)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse(sqlstring))

                    If r Is Nothing Then
                        r = New ProjectPlanRows(uow)
                    End If

                    r.ProjectPlan = vp
                    ' Only the net is credited here, and the VAT share is credited separately
                    ' below. A net of 1000 with KeyValue 0.27 therefore gives credits of 1000 and
                    ' 270 against a debit of 1270.
                    r.CreditAmountContractHUF += ProjectPlanRow.AmountNettoHUF

                    coa = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", CoaAccountNumber))
                    If Not coa Is Nothing Then
                        r.ChartOfAccountsName = coa.Name
                    End If
                    r.AccountNumber = CoaAccountNumber
                    r.Controlling = ProjectPlanRow.Controlling
                    r.CostHolder = ProjectPlanRow.CostHolder
                    r.DateYear = ProjectPlanRow.DateYear
                    r.DateMonth = ProjectPlanRow.DateMonth
                    r.JobNumberObjects = ProjectPlanRow.JobNumberObjects
                    r.UniqueObjects = ProjectPlanRow.UniqueObjects
                    uow.CommitTransaction()
                End If
            End If

            ' The VAT's account for the year in eOut mode receives the VAT share; no VAT row is
            ' written when the group has no VAT or the VAT has no account for that year.
            If Not VAT Is Nothing Then
                coa = VAT.GetChartOfAccounts(ProjectPlanRow.DateYear, eVATMode.eOut)
                If Not coa Is Nothing Then
                    CoaAccountNumber = coa.AccountNumber
                    sqlstring = " ProjectPlan.Oid='" & vp.Oid.ToString() & "' and AccountNumber='" & CoaAccountNumber & "' and"
                    sqlstring += " DateYear=" & ProjectPlanRow.DateYear & " and "
                    sqlstring += " DateMonth=" & ProjectPlanRow.DateMonth & " and "

                    If ProjectPlanRow.Controlling Is Nothing Then
                        sqlstring += "isnull(Controlling)=True and "
                    Else
                        sqlstring += " Controlling.Oid='" & ProjectPlanRow.Controlling.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.CostHolder Is Nothing Then
                        sqlstring += " isnull(CostHolder)=True and "
                    Else
                        sqlstring += " CostHolder.Oid='" & ProjectPlanRow.CostHolder.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.CostPlace Is Nothing Then
                        sqlstring += " isnull(CostPlace)=True and "
                    Else
                        sqlstring += " CostPlace.Oid='" & ProjectPlanRow.CostPlace.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.UniqueObjects Is Nothing Then
                        sqlstring += " isnull(UniqueObjects)=True and "
                    Else
                        sqlstring += " UniqueObjects.Oid='" & ProjectPlanRow.UniqueObjects.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.JobNumberObjects Is Nothing Then
                        sqlstring += " isnull(JobNumberObjects)=True "
                    Else
                        sqlstring += " JobNumberObjects.Oid='" & ProjectPlanRow.JobNumberObjects.Oid.ToString() & "' "
                    End If

                    r = uow.FindObject(Of ProjectPlanRows)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse(sqlstring))

                    If r Is Nothing Then
                        r = New ProjectPlanRows(uow)
                    End If

                    r.ProjectPlan = vp
                    ' The VAT share is net times KeyValue, rounded the same way as the gross: 333
                    ' × 0.27 = 89.91 becomes 90. With a whole-number net, the gross 423 equals net
                    ' 333 plus VAT 90.
                    r.CreditAmountContractHUF += Math.Round(ProjectPlanRow.AmountNettoHUF * VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                    coa = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", CoaAccountNumber))
                    If Not coa Is Nothing Then
                        r.ChartOfAccountsName = coa.Name
                    End If
                    r.AccountNumber = CoaAccountNumber
                    r.Controlling = ProjectPlanRow.Controlling
                    r.CostHolder = ProjectPlanRow.CostHolder
                    r.DateYear = ProjectPlanRow.DateYear
                    r.DateMonth = ProjectPlanRow.DateMonth
                    r.JobNumberObjects = ProjectPlanRow.JobNumberObjects
                    r.UniqueObjects = ProjectPlanRow.UniqueObjects
                    uow.CommitTransaction()
                End If
            End If
        Next

        uow.CommitTransaction()
        RaiseEvent FinalWork()

        ' Mirrors the previous phase for contracts whose template has PartnerType 1, with the
        ' sides swapped. The customer account, taken in eIn mode, receives the gross as a credit,
        ' and the Controlling and VAT accounts are debited.
        SQLFact = From _ContractRows In ContractRowsQuery
                  Where _ContractRows.Contracts.State = State.Signed And _ContractRows.Contracts.ContractTemplate.PartnerType = 1 And _ContractRows.DateExecution.Date >= vp.DateFrom.Date And _ContractRows.DateExecution.Date < vp.DateTo.Date And _ContractRows.Contracts IsNot Nothing And
                  (_ContractRows.Contracts.CustomersFrom.Oid = vp.CustomersFrom.Oid)
                  Group By _ContractRows.DateExecution.Date.Year,
                           _ContractRows.DateExecution.Date.Month,
                           _ContractRows.Controlling,
                           _ContractRows.CostHolder,
                           _ContractRows.CostPlace,
                           _ContractRows.UniqueObjects,
                           _ContractRows.Contracts.Customers,
                           _ContractRows.VAT,
                           _ContractRows.JobNumberObjects Into g = Group
                  Select DateYear = Year,
                         DateMonth = Month,
                         Controlling,
                         CostHolder,
                         CostPlace,
                         UniqueObjects,
                         JobNumberObjects,
                         VAT,
                         Customers,
                         AmountNettoHUF = g.Sum(Function(inv) inv.QTT * inv.NettoPriceHUF)

        RaiseEvent InitWork(1, 1, SQLFact.Count())
        For Each ProjectPlanRow In SQLFact
            RaiseEvent DoWork()

            Customer = ProjectPlanRow.Customers
            ' eIn mode selects the customer's account for this direction, and a missing account
            ' clears the number as in the previous phase.
            coa = Customer.CustomersGLParameters.GetChartOfAccounts(ProjectPlanRow.DateYear, eVATMode.eIn)

            If Not coa Is Nothing Then
                CoaAccountNumber = coa.AccountNumber
            Else
                CoaAccountNumber = ""
            End If

            sqlstring = " ProjectPlan.Oid='" & vp.Oid.ToString() & "' and AccountNumber='" & CoaAccountNumber & "' and"
            sqlstring += " DateYear=" & ProjectPlanRow.DateYear & " and "
            sqlstring += " DateMonth=" & ProjectPlanRow.DateMonth & " and "

            If ProjectPlanRow.Controlling Is Nothing Then
                sqlstring += "isnull(Controlling)=True and "
            Else
                sqlstring += " Controlling.Oid='" & ProjectPlanRow.Controlling.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.CostHolder Is Nothing Then
                sqlstring += " isnull(CostHolder)=True and "
            Else
                sqlstring += " CostHolder.Oid='" & ProjectPlanRow.CostHolder.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.CostPlace Is Nothing Then
                sqlstring += " isnull(CostPlace)=True and "
            Else
                sqlstring += " CostPlace.Oid='" & ProjectPlanRow.CostPlace.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.UniqueObjects Is Nothing Then
                sqlstring += " isnull(UniqueObjects)=True and "
            Else
                sqlstring += " UniqueObjects.Oid='" & ProjectPlanRow.UniqueObjects.Oid.ToString() & "' and "
            End If

            If ProjectPlanRow.JobNumberObjects Is Nothing Then
                sqlstring += " isnull(JobNumberObjects)=True "
            Else
                sqlstring += " JobNumberObjects.Oid='" & ProjectPlanRow.JobNumberObjects.Oid.ToString() & "' "
            End If

            r = uow.FindObject(Of ProjectPlanRows)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse(sqlstring))

            If r Is Nothing Then
                r = New ProjectPlanRows(uow)
            End If

            r.ProjectPlan = vp

            Dim VAT As VAT = ProjectPlanRow.VAT
            If Not VAT Is Nothing Then
                ' The gross is credited to the customer account, computed as in the partner type 0
                ' phase: a net of 1000 with KeyValue 0.27 adds 1270.
                r.CreditAmountContractHUF += Math.Round(ProjectPlanRow.AmountNettoHUF * (1 + VAT.KeyValue), 0, MidpointRounding.AwayFromZero)
            Else
                r.CreditAmountContractHUF += ProjectPlanRow.AmountNettoHUF
            End If

            coa = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", CoaAccountNumber))
            If Not coa Is Nothing Then
                r.ChartOfAccountsName = coa.Name
            End If
            r.AccountNumber = CoaAccountNumber
            r.Controlling = ProjectPlanRow.Controlling
            r.CostHolder = ProjectPlanRow.CostHolder
            r.DateYear = ProjectPlanRow.DateYear
            r.DateMonth = ProjectPlanRow.DateMonth
            r.JobNumberObjects = ProjectPlanRow.JobNumberObjects
            r.UniqueObjects = ProjectPlanRow.UniqueObjects
            uow.CommitTransaction()

            ' Credit referencia kontó
            ' ÁFA Credit
            Dim Controlling As Controlling = ProjectPlanRow.Controlling
            ' Counter-entries on the debit side: the net goes to the Controlling's account and the
            ' VAT share to the VAT's account in eIn mode.
            If Not Controlling Is Nothing Then
                coa = Controlling.GetChartOfAccounts(ProjectPlanRow.DateYear, False)
                If Not coa Is Nothing Then
                    CoaAccountNumber = coa.AccountNumber
                    sqlstring = " ProjectPlan.Oid='" & vp.Oid.ToString() & "' and AccountNumber='" & CoaAccountNumber & "' and"
                    sqlstring += " DateYear=" & ProjectPlanRow.DateYear & " and "
                    sqlstring += " DateMonth=" & ProjectPlanRow.DateMonth & " and "

                    If ProjectPlanRow.Controlling Is Nothing Then
                        sqlstring += "isnull(Controlling)=True and "
                    Else
                        sqlstring += " Controlling.Oid='" & ProjectPlanRow.Controlling.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.CostHolder Is Nothing Then
                        sqlstring += " isnull(CostHolder)=True and "
                    Else
                        sqlstring += " CostHolder.Oid='" & ProjectPlanRow.CostHolder.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.CostPlace Is Nothing Then
                        sqlstring += " isnull(CostPlace)=True and "
                    Else
                        sqlstring += " CostPlace.Oid='" & ProjectPlanRow.CostPlace.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.UniqueObjects Is Nothing Then
                        sqlstring += " isnull(UniqueObjects)=True and "
                    Else
                        sqlstring += " UniqueObjects.Oid='" & ProjectPlanRow.UniqueObjects.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.JobNumberObjects Is Nothing Then
                        sqlstring += " isnull(JobNumberObjects)=True "
                    Else
                        sqlstring += " JobNumberObjects.Oid='" & ProjectPlanRow.JobNumberObjects.Oid.ToString() & "' "
                    End If

                    r = uow.FindObject(Of ProjectPlanRows)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse(sqlstring))

                    If r Is Nothing Then
                        r = New ProjectPlanRows(uow)
                    End If

                    r.ProjectPlan = vp
                    ' Only the net is debited here; the VAT share is debited in the block below.
                    r.DebitAmountContractHUF += ProjectPlanRow.AmountNettoHUF

                    coa = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", CoaAccountNumber))
                    If Not coa Is Nothing Then
                        r.ChartOfAccountsName = coa.Name
                    End If
                    r.AccountNumber = CoaAccountNumber
                    r.Controlling = ProjectPlanRow.Controlling
                    r.CostHolder = ProjectPlanRow.CostHolder
                    r.DateYear = ProjectPlanRow.DateYear
                    r.DateMonth = ProjectPlanRow.DateMonth
                    r.JobNumberObjects = ProjectPlanRow.JobNumberObjects
                    r.UniqueObjects = ProjectPlanRow.UniqueObjects
                    uow.CommitTransaction()
                End If
            End If

            If Not VAT Is Nothing Then
                coa = VAT.GetChartOfAccounts(ProjectPlanRow.DateYear, eVATMode.eIn)
                If Not coa Is Nothing Then
                    CoaAccountNumber = coa.AccountNumber
                    sqlstring = " ProjectPlan.Oid='" & vp.Oid.ToString() & "' and AccountNumber='" & CoaAccountNumber & "' and"
                    sqlstring += " DateYear=" & ProjectPlanRow.DateYear & " and "
                    sqlstring += " DateMonth=" & ProjectPlanRow.DateMonth & " and "

                    If ProjectPlanRow.Controlling Is Nothing Then
                        sqlstring += "isnull(Controlling)=True and "
                    Else
                        sqlstring += " Controlling.Oid='" & ProjectPlanRow.Controlling.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.CostHolder Is Nothing Then
                        sqlstring += " isnull(CostHolder)=True and "
                    Else
                        sqlstring += " CostHolder.Oid='" & ProjectPlanRow.CostHolder.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.CostPlace Is Nothing Then
                        sqlstring += " isnull(CostPlace)=True and "
                    Else
                        sqlstring += " CostPlace.Oid='" & ProjectPlanRow.CostPlace.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.UniqueObjects Is Nothing Then
                        sqlstring += " isnull(UniqueObjects)=True and "
                    Else
                        sqlstring += " UniqueObjects.Oid='" & ProjectPlanRow.UniqueObjects.Oid.ToString() & "' and "
                    End If

                    If ProjectPlanRow.JobNumberObjects Is Nothing Then
                        sqlstring += " isnull(JobNumberObjects)=True "
                    Else
                        sqlstring += " JobNumberObjects.Oid='" & ProjectPlanRow.JobNumberObjects.Oid.ToString() & "' "
                    End If

                    r = uow.FindObject(Of ProjectPlanRows)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse(sqlstring))

                    If r Is Nothing Then
                        r = New ProjectPlanRows(uow)
                    End If

                    r.ProjectPlan = vp
                    ' Same rounding as elsewhere, so 333 × 0.27 = 89.91 is debited as 90.
                    r.DebitAmountContractHUF += Math.Round(ProjectPlanRow.AmountNettoHUF * VAT.KeyValue, 0, MidpointRounding.AwayFromZero)

                    coa = uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=?", CoaAccountNumber))
                    If Not coa Is Nothing Then
                        r.ChartOfAccountsName = coa.Name
                    End If
                    r.AccountNumber = CoaAccountNumber
                    r.Controlling = ProjectPlanRow.Controlling
                    r.CostHolder = ProjectPlanRow.CostHolder
                    r.DateYear = ProjectPlanRow.DateYear
                    r.DateMonth = ProjectPlanRow.DateMonth
                    r.JobNumberObjects = ProjectPlanRow.JobNumberObjects
                    r.UniqueObjects = ProjectPlanRow.UniqueObjects
                    uow.CommitTransaction()
                End If
            End If
        Next

        uow.CommitTransaction()

        ' Removes rows that hold no amounts: every record in the table whose six amount columns,
        ' plan columns included, are all zero. The condition names no plan, so it covers the rows
        ' of every plan.
        sqlstring = " Delete from """ & GetType(ProjectPlanRows).Name & """ "
        sqlstring += " Where ""DebitAmountPlanHUF""=0 and "
        sqlstring += "       ""CreditAmountPlanHUF""=0 and "
        sqlstring += "       ""DebitAmountFactHUF""=0 and "
        sqlstring += "       ""CreditAmountFactHUF""=0 and "
        sqlstring += "       ""DebitAmountContractHUF""=0 and "
        sqlstring += "       ""CreditAmountContractHUF""=0 "
        ' The delete runs through the object space's session after uow's last commit, so every row
        ' written in this run is already in the database when it executes.
        os.Session.ExecuteNonQuery(sqlstring)
        ' FinalWork for the last phase is raised only after the cleanup.
        RaiseEvent FinalWork()
        Finally
            ' uow is disposed first, then the object space whose data layer it shares.
            uow.Dispose()
            os.Dispose()
        End Try
    End Sub
End Class
