' Runs the year-end ledger workflow for the selected GLOpenCloseHeader. Each action loads the
' header into a fresh object space, builds or deletes GLMixed documents and their GLRows, commits,
' and asks TrialBalanceVC to load the matching trial-balance header. The steps pass data to each
' other through the header. Profit closing reads TrialBalanceHeaderBeforeClose, balance closing
' reads TrialBalanceHeaderAfterDividend, and opening copies the rows of
' GLMixed_AfterClose_Ballance, so the actions depend on that order. Reopening deletes everything
' hanging off the header and clears its flags. Every action clears GLOBAL_HAS_Audit while it runs,
' restores it in Finally, shows errors in a message box instead of rethrowing, and reports
' progress through the InitWork, DoWork and FinalWork events.
Imports System.Data.SqlClient
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.SystemModule


Partial Public Class GLOpenCloseVC
    Inherits ViewController

    ''' <summary>
    ''' InitializeComponent must run first, because RegisterActions registers the actions it creates
    ''' in components with this controller.
    ''' </summary>
    Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    ''' <summary>
    ''' Prepares the before-close trial balance. It resolves the selected header, then has
    ''' TrialBalanceVC fill GLOC.TrialBalanceHeaderBeforeClose through ObjectSpace1;
    ''' aCloseAccountYearSheetProfit later iterates that trial balance.
    ''' </summary>
    Private Sub aGenerateOpenCloseRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateOpenCloseRows.Execute
        Try
            ' Cleared for the whole action; the Finally block sets it back to True whether the
            ' action succeeds or fails.
            GLOBAL_HAS_Audit = False
            Dim Assignment As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' A separate object space keeps these changes apart from the view's own object space
            ' until CommitChanges is called.
            Dim ObjectSpace1 As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
            Dim Uow As UnitOfWork = New UnitOfWork(ObjectSpace1.Session.DataLayer)

            ' The selected header is first brought into ObjectSpace1 to read its Oid, then loaded
            ' again by that key in Uow. View.SelectedObjects(0) throws when nothing is selected,
            ' and the Catch below shows that as a message.
            Dim GLOC As GLOpenCloseHeader = Uow.GetObjectByKey(Of GLOpenCloseHeader)(ObjectSpace1.GetObject(TryCast(View.SelectedObjects(0), GLOpenCloseHeader)).Oid)
            Dim ListOfActiveAccount As XPCollection(Of ChartOfAccounts) = New XPCollection(Of ChartOfAccounts)(Uow, CriteriaOperator.Parse("AccountYear=? and IsParent=False", GLOC.AccountYearClose))
            Dim AmountHUF As Double = 0
            Dim AmountDEV As Double = 0

            Dim xp_Query_GLRows As XPQuery(Of GLRows) = New XPQuery(Of GLRows)(Uow)

            ' Each account lookup filters by number and by year: 491 belongs to the opening year,
            ' while 599, 493 and 492 belong to the closing year.
            Dim AccountNumber = Uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='491' and AccountYear=?", GLOC.AccountYearOpen))
            Dim PartnerAccountNumber = Uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='599' and AccountYear=?", GLOC.AccountYearClose))
            Dim AccountNumber_493 = Uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='493' and AccountYear=?", GLOC.AccountYearClose))
            Dim PartnerAccountNumber_492 = Uow.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='492' and AccountYear=?", GLOC.AccountYearClose))


            ' Both loaders get ObjectSpace1 and the same header, New first and OpenClose second.
            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceNew(ObjectSpace1, GLOC.TrialBalanceHeaderBeforeClose)
            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceOpenClose(ObjectSpace1, GLOC.TrialBalanceHeaderBeforeClose)

            ' Commits the unit of work, then refreshes the view so it shows the reloaded header.
            Uow.CommitChanges()

            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()

        Catch ex As Exception
            ' Errors do not propagate: the message text is shown and the action ends without
            ' committing anything further.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HIBA !")
        Finally
            GLOBAL_HAS_Audit = True
            ' FinalWork is raised in Finally, so a progress listener is closed on error as well.
            RaiseEvent FinalWork()
        End Try

    End Sub

    ''' <summary>
    ''' Closes the balance-sheet accounts of the closing year to account 492. For each leaf account
    ''' of class 1 to 4 in the after-dividend trial balance, it books one row into
    ''' GLOC.GLMixed_AfterClose_Ballance that brings the account's net HUF balance to zero against
    ''' 492. aCloseAccountYearBallance depends on aGenerateTrialBalanceDividend having loaded that
    ''' trial balance, and aOpenNewAccountYear later mirrors the document this action builds.
    ''' </summary>
    Private Sub aCloseAccountYearBallance_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCloseAccountYearBallance.Execute
        Try
            GLOBAL_HAS_Audit = False
            Dim Assignment As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim ObjectSpace1 As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)

            ' GetObject returns the selected header as seen by ObjectSpace1, so changes made to it
            ' here are committed with that space.
            Dim GLOC As GLOpenCloseHeader = ObjectSpace1.GetObject(TryCast(View.SelectedObjects(0), GLOpenCloseHeader))
            Dim PartnerAccountNumber_492 = ObjectSpace1.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='492' and AccountYear=?", GLOC.AccountYearClose))


            Dim Status As Boolean = True
            Dim NagySzamlank As GLRows = Nothing

            ' Rerunning reuses the existing document: its old rows are deleted and replaced. On
            ' the first run a new GLMixed is created and linked to the header.
            If GLOC.GLMixed_AfterClose_Ballance IsNot Nothing Then
                ObjectSpace1.Delete(GLOC.GLMixed_AfterClose_Ballance.GLRows)
            Else
                GLOC.GLMixed_AfterClose_Ballance = ObjectSpace1.CreateObject(Of GLMixed)()
            End If

            ' The document fields are rewritten on every run: HUF at rate 1, dated 31 December of
            ' AccountYearClose, and not editable. The document number is built from the header's
            ' ShortName.
            GLOC.GLMixed_AfterClose_Ballance.CurrencyName = ObjectSpace1.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            GLOC.GLMixed_AfterClose_Ballance.CurrencyRate = 1.0
            GLOC.GLMixed_AfterClose_Ballance.CustomersFrom = GLOC.CustomersFrom
            GLOC.GLMixed_AfterClose_Ballance.DateCreated = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
            GLOC.GLMixed_AfterClose_Ballance.DateExecution = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
            GLOC.GLMixed_AfterClose_Ballance.DatePayment = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
            GLOC.GLMixed_AfterClose_Ballance.DocumentNumber = String.Format("{0} - mérlegszámla záró", GLOC.ShortName)
            GLOC.GLMixed_AfterClose_Ballance.GLDocumentType = eGLDocumentType.eGLMixed
            GLOC.GLMixed_AfterClose_Ballance.GLOpenCloseHeader = GLOC
            GLOC.GLMixed_AfterClose_Ballance.IsEditable = False
            GLOC.GLMixed_AfterClose_Ballance.IsStorno = False
            GLOC.GLMixed_AfterClose_Ballance.NoteHeader = ""

            ' Progress goes from 1 in steps of 1 up to the number of trial balance rows. DoWork
            ' fires once per row, including the rows skipped below.
            RaiseEvent InitWork(1, 1, GLOC.TrialBalanceHeaderAfterDividend.TrialBalance.Count)
            For Each TrialBalance As TrialBalance In GLOC.TrialBalanceHeaderAfterDividend.TrialBalance
                RaiseEvent DoWork()


                ' Only account numbers whose first character is 1, 2, 3 or 4 are treated as
                ' balance-sheet accounts; any other first character skips the row. For an empty
                ' number, Mid returns an empty string, which also skips.
                Select Case Mid(TrialBalance.ChartOfAccounts.AccountNumber, 1, 1)
                    Case "1", "2", "3", "4" 'Mérlegszámla
                    Case Else
                        Continue For
                End Select


                ' Each leaf account gets one row for its net balance. Example: debit 1000 and
                ' credit 300 give 700 > 0, so the row debits 492 and credits the account with 700,
                ' leaving the account at zero. Debit 200 and credit 500 take the Else branch,
                ' debiting the account and crediting 492 with 300. Equal totals also take the Else
                ' branch and produce a row of 0.
                If TrialBalance.ChartOfAccounts.IsParent = False Then
                    Dim NewGLRows As GLRows = ObjectSpace1.CreateObject(Of GLRows)()
                    NewGLRows.GLHeader = GLOC.GLMixed_AfterClose_Ballance
                    NewGLRows.GLRowsGUID = Guid.NewGuid
                    If TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF > 0 Then
                        NewGLRows.DebitChartOfAccounts = PartnerAccountNumber_492
                        NewGLRows.CreditChartOfAccounts = TrialBalance.ChartOfAccounts
                        NewGLRows.AmountHUF = Math.Abs(TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF)
                        ' Looks for a liquid asset tied to the credited account, for this customer
                        ' and the year of DateExecution (AccountYearClose). If one is found, the
                        ' row is linked to it and gets a foreign-currency amount.
                        Dim Liquid As LiquidAssetsYear = ObjectSpace1.FindObject(Of LiquidAssetsYear)(CriteriaOperator.Parse("AccountYear=? and ChartOfAccounts=? and LiquidAssets.CustomerFrom.Oid=?", NewGLRows.GLHeader.DateExecution.Year, NewGLRows.CreditChartOfAccounts, GLOC.CustomersFrom.Oid))
                        If Liquid IsNot Nothing Then
                            NewGLRows.LiquidAssets = Liquid.LiquidAssets
                            ' A bank asset takes its currency balance from the GLBank whose main
                            ' liquid asset matches; the three checkout types take it from the
                            ' matching GLCassa. Any other type, or no matching document, leaves
                            ' AmountDEV unchanged.
                            Select Case Liquid.LiquidAssets.LiquidAssetsType
                                Case eLiquidAssetsType.NormalBank
                                    Dim GLBank As GLBank = ObjectSpace1.FindObject(Of GLBank)(CriteriaOperator.Parse("LiquidAssets_Main=?", Liquid.LiquidAssets))
                                    If GLBank IsNot Nothing Then
                                        ' The balance is requested as of the document's execution
                                        ' date, 31 December of the closing year.
                                        NewGLRows.AmountDEV = GLBank.GetBallanceDEV(Liquid.LiquidAssets, NewGLRows.GLHeader.DateExecution)
                                    End If
                                Case eLiquidAssetsType.NormalCheckout, eLiquidAssetsType.DepositCheckout, eLiquidAssetsType.CurrencyCheckout
                                    Dim GLCassa As GLCassa = ObjectSpace1.FindObject(Of GLCassa)(CriteriaOperator.Parse("LiquidAssets_Cassa=?", Liquid.LiquidAssets))
                                    If GLCassa IsNot Nothing Then
                                        NewGLRows.AmountDEV = GLCassa.GetBallanceDEV(Liquid.LiquidAssets, NewGLRows.GLHeader.DateExecution)
                                    End If
                            End Select
                        End If

                    Else
                        NewGLRows.CreditChartOfAccounts = PartnerAccountNumber_492
                        NewGLRows.DebitChartOfAccounts = TrialBalance.ChartOfAccounts
                        NewGLRows.AmountHUF = Math.Abs(TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF)

                        ' Same lookup as in the branch above, but on the debit side, because here
                        ' the closed account is the debit account.
                        Dim Liquid As LiquidAssetsYear = ObjectSpace1.FindObject(Of LiquidAssetsYear)(CriteriaOperator.Parse("AccountYear=? and ChartOfAccounts=? and LiquidAssets.CustomerFrom.Oid=?", NewGLRows.GLHeader.DateExecution.Year, NewGLRows.DebitChartOfAccounts, GLOC.CustomersFrom.Oid))
                        If Liquid IsNot Nothing Then
                            NewGLRows.LiquidAssets = Liquid.LiquidAssets

                            Select Case Liquid.LiquidAssets.LiquidAssetsType
                                Case eLiquidAssetsType.NormalBank
                                    Dim GLBank As GLBank = ObjectSpace1.FindObject(Of GLBank)(CriteriaOperator.Parse("LiquidAssets_Main=?", Liquid.LiquidAssets))
                                    If GLBank IsNot Nothing Then
                                        NewGLRows.AmountDEV = GLBank.GetBallanceDEV(Liquid.LiquidAssets, NewGLRows.GLHeader.DateExecution)
                                    End If
                                Case eLiquidAssetsType.NormalCheckout, eLiquidAssetsType.DepositCheckout, eLiquidAssetsType.CurrencyCheckout
                                    Dim GLCassa As GLCassa = ObjectSpace1.FindObject(Of GLCassa)(CriteriaOperator.Parse("LiquidAssets_Cassa=?", Liquid.LiquidAssets))
                                    If GLCassa IsNot Nothing Then
                                        NewGLRows.AmountDEV = GLCassa.GetBallanceDEV(Liquid.LiquidAssets, NewGLRows.GLHeader.DateExecution)
                                    End If
                            End Select
                        End If
                    End If

                    ' Fields common to every generated row; the note marks the row as posted to
                    ' 492.
                    NewGLRows.DateExecution = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
                    NewGLRows.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow
                    NewGLRows.NoteRows = "-> 492"
                    NewGLRows.PartnerType = ePartnerType.eNotSet
                    NewGLRows.TransactionType = eTransactionType.eNotSet

                End If
            Next

            RaiseEvent FinalWork()

            ' Both flags are set here, so a completed balance closing also marks the profit
            ' closing as done.
            GLOC.IsClosedSheetProfit = True

            GLOC.IsClosedBallance = True
            ' Rows are committed before the after-close trial balance is loaded, so the loaders
            ' see the new document. The second commit then stores whatever the loaders changed in
            ' ObjectSpace1.
            ObjectSpace1.CommitChanges()

            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceNew(ObjectSpace1, GLOC.TrialBalanceHeaderAfterClose_Ballance)
            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceOpenClose(ObjectSpace1, GLOC.TrialBalanceHeaderAfterClose_Ballance)

            ObjectSpace1.CommitChanges()

            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HIBA !")
        Finally
            GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try
    End Sub


    ''' <summary>
    ''' Closes the profit-and-loss accounts of the closing year into
    ''' GLOC.GLMixed_AfterClose_SheetProfit. Class 5 leaf accounts are zeroed against 599, their net
    ''' total is moved from 599 to 493, and class 8 and 9 leaf accounts are zeroed directly against
    ''' 493. It reads TrialBalanceHeaderBeforeClose, so aGenerateOpenCloseRows must have loaded it
    ''' first.
    ''' </summary>
    Private Sub aCloseAccountYearSheetProfit_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCloseAccountYearSheetProfit.Execute
        Try
            GLOBAL_HAS_Audit = False
            Dim Assignment As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim ObjectSpace1 As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)

            Dim GLOC As GLOpenCloseHeader = ObjectSpace1.GetObject(TryCast(View.SelectedObjects(0), GLOpenCloseHeader))
            ' Running net of the class 5 rows as seen from 599: a row that debits 599 adds its
            ' amount, and a row that credits 599 subtracts it.
            Dim AccountEredmeny As Double = 0.0

            ' 599 and 493 must exist in the closing year and have no children, because rows are
            ' posted directly on them. Otherwise an exception with a message is thrown before the
            ' document is touched, and the Catch shows it.
            Dim CostAccount As ChartOfAccounts = ObjectSpace1.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber='599'", GLOC.AccountYearClose))
            If CostAccount IsNot Nothing Then
                If CostAccount.Children.Count > 0 Then
                    Throw New Exception("*Nem könyvelhetõ az 599 költség záró számla, mert vannak gyermekei !")
                End If
            Else
                Throw New Exception("*Nincs 599 költség záró számla !")
            End If


            Dim AfterEredmenyAccount As ChartOfAccounts = ObjectSpace1.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber='493'", GLOC.AccountYearClose))
            If AfterEredmenyAccount IsNot Nothing Then
                If AfterEredmenyAccount.Children.Count > 0 Then
                    Throw New Exception("*Nem könyvelhetõ az 493 számla, mert vannak gyermekei !")
                End If
            Else
                Throw New Exception("*Nincs 493 eredmény záró számla !")
            End If

            ' As in the balance closing, a rerun deletes the old rows and keeps the document; the
            ' first run creates the document.
            If GLOC.GLMixed_AfterClose_SheetProfit IsNot Nothing Then
                ObjectSpace1.Delete(GLOC.GLMixed_AfterClose_SheetProfit.GLRows)
            Else
                GLOC.GLMixed_AfterClose_SheetProfit = ObjectSpace1.CreateObject(Of GLMixed)()
            End If

            ' Same document setup as the balance document, with its own document-number text.
            GLOC.GLMixed_AfterClose_SheetProfit.CurrencyName = ObjectSpace1.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            GLOC.GLMixed_AfterClose_SheetProfit.CurrencyRate = 1.0
            GLOC.GLMixed_AfterClose_SheetProfit.CustomersFrom = GLOC.CustomersFrom
            GLOC.GLMixed_AfterClose_SheetProfit.DateCreated = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
            GLOC.GLMixed_AfterClose_SheetProfit.DateExecution = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
            GLOC.GLMixed_AfterClose_SheetProfit.DatePayment = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
            GLOC.GLMixed_AfterClose_SheetProfit.DocumentNumber = String.Format("{0} - eredményszámla záró", GLOC.ShortName)
            GLOC.GLMixed_AfterClose_SheetProfit.GLDocumentType = eGLDocumentType.eGLMixed
            GLOC.GLMixed_AfterClose_SheetProfit.GLOpenCloseHeader = GLOC
            GLOC.GLMixed_AfterClose_SheetProfit.IsEditable = False
            GLOC.GLMixed_AfterClose_SheetProfit.IsStorno = False
            GLOC.GLMixed_AfterClose_SheetProfit.NoteHeader = ""


            RaiseEvent InitWork(1, 1, GLOC.TrialBalanceHeaderBeforeClose.TrialBalance.Count)

            For Each TrialBalance As TrialBalance In GLOC.TrialBalanceHeaderBeforeClose.TrialBalance
                RaiseEvent DoWork()

                ' Like "5*" matches account numbers whose first character is 5.
                If TrialBalance.ChartOfAccounts.AccountNumber Like "5*" And TrialBalance.ChartOfAccounts.IsParent = False Then
                    Dim NewGLRows As GLRows = ObjectSpace1.CreateObject(Of GLRows)()
                    NewGLRows.GLHeader = GLOC.GLMixed_AfterClose_SheetProfit
                    NewGLRows.GLRowsGUID = Guid.NewGuid
                    ' Example: account 51 with debit 800 and credit 100 gives a row debiting 599
                    ' and crediting 51 with 700, so AccountEredmeny becomes 700. Account 52 with
                    ' debit 0 and credit 1000 then gives a row debiting 52 and crediting 599 with
                    ' 1000, so AccountEredmeny drops to -300.
                    If TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF > 0 Then
                        NewGLRows.DebitChartOfAccounts = CostAccount
                        NewGLRows.CreditChartOfAccounts = TrialBalance.ChartOfAccounts
                        NewGLRows.AmountHUF = Math.Abs(TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF)
                        AccountEredmeny = AccountEredmeny + NewGLRows.AmountHUF
                    Else
                        NewGLRows.CreditChartOfAccounts = CostAccount
                        NewGLRows.DebitChartOfAccounts = TrialBalance.ChartOfAccounts
                        NewGLRows.AmountHUF = Math.Abs(TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF)
                        AccountEredmeny = AccountEredmeny - NewGLRows.AmountHUF
                    End If

                    NewGLRows.DateExecution = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
                    NewGLRows.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow
                    NewGLRows.NoteRows = "-> 599"
                    NewGLRows.PartnerType = ePartnerType.eNotSet
                    NewGLRows.TransactionType = eTransactionType.eNotSet
                End If
            Next

            RaiseEvent FinalWork()
            ' One row moves the class 5 net from 599 to 493. In the example, -300 is not > 0, so
            ' 493 is credited and 599 debited with 300, which leaves 599 at zero. A total of
            ' exactly 0 also takes the Else branch and produces a row of 0.
            Dim EredmenyRows As GLRows = ObjectSpace1.CreateObject(Of GLRows)()
            EredmenyRows.GLHeader = GLOC.GLMixed_AfterClose_SheetProfit
            EredmenyRows.GLRowsGUID = Guid.NewGuid
            If AccountEredmeny > 0 Then
                EredmenyRows.DebitChartOfAccounts = AfterEredmenyAccount
                EredmenyRows.CreditChartOfAccounts = CostAccount
                EredmenyRows.AmountHUF = AccountEredmeny
            Else
                EredmenyRows.CreditChartOfAccounts = AfterEredmenyAccount
                EredmenyRows.DebitChartOfAccounts = CostAccount
                EredmenyRows.AmountHUF = Math.Abs(AccountEredmeny)
            End If

            EredmenyRows.DateExecution = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
            EredmenyRows.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow
            EredmenyRows.NoteRows = "599 -> 493"
            EredmenyRows.PartnerType = ePartnerType.eNotSet
            EredmenyRows.TransactionType = eTransactionType.eNotSet

            ' Progress restarts for a second pass over the same trial balance.
            RaiseEvent InitWork(1, 1, GLOC.TrialBalanceHeaderBeforeClose.TrialBalance.Count)

            For Each TrialBalance As TrialBalance In GLOC.TrialBalanceHeaderBeforeClose.TrialBalance
                RaiseEvent DoWork()

                ' Classes 8 and 9 are closed straight to 493 with the same sign rule. They are not
                ' added to AccountEredmeny, so the 599 -> 493 row covers class 5 only.
                If ((TrialBalance.ChartOfAccounts.AccountNumber Like "8*") Or (TrialBalance.ChartOfAccounts.AccountNumber Like "9*")) And TrialBalance.ChartOfAccounts.IsParent = False Then
                    Dim NewGLRows As GLRows = ObjectSpace1.CreateObject(Of GLRows)()
                    NewGLRows.GLHeader = GLOC.GLMixed_AfterClose_SheetProfit
                    NewGLRows.GLRowsGUID = Guid.NewGuid
                    If TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF > 0 Then
                        NewGLRows.DebitChartOfAccounts = AfterEredmenyAccount
                        NewGLRows.CreditChartOfAccounts = TrialBalance.ChartOfAccounts
                        NewGLRows.AmountHUF = Math.Abs(TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF)

                    Else
                        NewGLRows.CreditChartOfAccounts = AfterEredmenyAccount
                        NewGLRows.DebitChartOfAccounts = TrialBalance.ChartOfAccounts
                        NewGLRows.AmountHUF = Math.Abs(TrialBalance.DebitAmountHUF - TrialBalance.CreditAmountHUF)
                    End If

                    NewGLRows.DateExecution = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
                    NewGLRows.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow
                    NewGLRows.NoteRows = ""
                    NewGLRows.PartnerType = ePartnerType.eNotSet
                    NewGLRows.TransactionType = eTransactionType.eNotSet
                End If
            Next

            ' Only the profit flag is set here; the balance flag is set by
            ' aCloseAccountYearBallance.
            GLOC.IsClosedSheetProfit = True

            ' Commits before TrialBalanceHeaderAfterClose_SheetProfit is loaded, so the loaders
            ' see the new rows, then commits again for what the loaders changed.
            ObjectSpace1.CommitChanges()
            RaiseEvent FinalWork()

            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceNew(ObjectSpace1, GLOC.TrialBalanceHeaderAfterClose_SheetProfit)
            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceOpenClose(ObjectSpace1, GLOC.TrialBalanceHeaderAfterClose_SheetProfit)

            ObjectSpace1.CommitChanges()

            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HIBA !")
        Finally
            GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try
    End Sub

    ''' <summary>
    ''' Undoes every year-end step for the selected header in one commit. It deletes all GLRows and
    ''' GLMixed documents linked to the header, clears the detail rows of its four after-step trial
    ''' balance headers, and resets all four step flags.
    ''' </summary>
    Private Sub aReopenAccountYear_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aReopenAccountYear.Execute
        Try
            GLOBAL_HAS_Audit = False
            Dim Assignment As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim ObjectSpace1 As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
            Dim GLOC As GLOpenCloseHeader = ObjectSpace1.GetObject(TryCast(View.SelectedObjects(0), GLOpenCloseHeader))

            ' If the selection does not resolve to a GLOpenCloseHeader, the action does nothing.
            If GLOC IsNot Nothing Then
                ' The maximum of 5 matches the five DoWork calls in this block.
                RaiseEvent InitWork(1, 1, 5)
                RaiseEvent DoWork()

                ' Queries first remove every row whose document points back to this header, then
                ' every GLMixed that does. The explicit deletes further down handle the documents
                ' the header references directly.
                Dim CollectionRows As XPCollection(Of GLRows) = New XPCollection(Of GLRows)(ObjectSpace1.Session, CriteriaOperator.Parse("GLHeader.GLOpenCloseHeader=?", GLOC))
                ObjectSpace1.Delete(CollectionRows)

                RaiseEvent DoWork()

                Dim CollectionGLMixed As XPCollection(Of GLMixed) = New XPCollection(Of GLMixed)(ObjectSpace1.Session, CriteriaOperator.Parse("GLOpenCloseHeader=?", GLOC))
                ObjectSpace1.Delete(CollectionGLMixed)
                GLOC.IsClosedBallance = False
                GLOC.IsClosedSheetProfit = False
                RaiseEvent DoWork()

                'Delete Trial balance
                If GLOC.TrialBalanceHeaderAfterClose_Ballance IsNot Nothing Then
                    ' Only the detail collections are deleted. The trial balance header objects
                    ' stay linked to GLOC so a later run can fill them again.
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterClose_Ballance.TrialBalance)
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterClose_Ballance.TrialBalanceOpenClose)
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterClose_Ballance.TrialBalanceSum)
                End If

                If GLOC.TrialBalanceHeaderAfterClose_SheetProfit IsNot Nothing Then
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterClose_SheetProfit.TrialBalance)
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterClose_SheetProfit.TrialBalanceOpenClose)
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterClose_SheetProfit.TrialBalanceSum)
                End If

                If GLOC.TrialBalanceHeaderAfterDividend IsNot Nothing Then
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterDividend.TrialBalance)
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterDividend.TrialBalanceOpenClose)
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterDividend.TrialBalanceSum)
                End If

                If GLOC.TrialBalanceHeaderAfterOpen IsNot Nothing Then
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterOpen.TrialBalance)
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterOpen.TrialBalanceOpenClose)
                    ObjectSpace1.Delete(GLOC.TrialBalanceHeaderAfterOpen.TrialBalanceSum)
                End If

                RaiseEvent DoWork()

                ' Each document the header references has its rows deleted first, then the
                ' document itself.
                If GLOC.GLMixed_AfterClose_Ballance IsNot Nothing Then
                    ObjectSpace1.Delete(GLOC.GLMixed_AfterClose_Ballance.GLRows)
                    ObjectSpace1.Delete(GLOC.GLMixed_AfterClose_Ballance)
                End If

                If GLOC.GLMixed_AfterClose_SheetProfit IsNot Nothing Then
                    ObjectSpace1.Delete(GLOC.GLMixed_AfterClose_SheetProfit.GLRows)
                    ObjectSpace1.Delete(GLOC.GLMixed_AfterClose_SheetProfit)
                End If

                If GLOC.GLMixed_AfterDividend IsNot Nothing Then
                    ObjectSpace1.Delete(GLOC.GLMixed_AfterDividend.GLRows)
                    ObjectSpace1.Delete(GLOC.GLMixed_AfterDividend)
                End If

                If GLOC.GLMixed_AfterOpen IsNot Nothing Then
                    ObjectSpace1.Delete(GLOC.GLMixed_AfterOpen.GLRows)
                    ObjectSpace1.Delete(GLOC.GLMixed_AfterOpen)
                End If

                RaiseEvent DoWork()

                ' All four flags are cleared, including IsDividend and IsOpenNew, so every step
                ' can be run again.
                GLOC.IsClosedBallance = False
                GLOC.IsClosedSheetProfit = False
                GLOC.IsDividend = False
                GLOC.IsOpenNew = False

                ' Deletions in ObjectSpace1 are only written by this single commit, so an
                ' exception earlier in the block writes nothing.
                ObjectSpace1.CommitChanges()

                RaiseEvent FinalWork()

                Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
            End If


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HIBA !")
        Finally
            GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the new year by mirroring the balance-closing document. Each row of
    ''' GLMixed_AfterClose_Ballance becomes a row in GLOC.GLMixed_AfterOpen that uses 491 instead of
    ''' 492 and the same-numbered account of AccountYearOpen. Foreign-currency liquid assets also
    ''' get an opening amount record. aCloseAccountYearBallance must have run first; otherwise
    ''' reading its rows throws and the Catch shows the message.
    ''' </summary>
    Private Sub aOpenNewAccountYear_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenNewAccountYear.Execute
        Try
            GLOBAL_HAS_Audit = False
            Dim Assignment As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim ObjectSpace1 As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
            Dim GLOC As GLOpenCloseHeader = ObjectSpace1.GetObject(TryCast(View.SelectedObjects(0), GLOpenCloseHeader))


            Dim GLRows As GLRows
            ' Non-HUF liquid assets of this customer for the opening year; they are used below to
            ' record opening amounts.
            Dim LiquidList As XPCollection(Of LiquidAssetsYear) = New XPCollection(Of LiquidAssetsYear)(ObjectSpace1.Session, CriteriaOperator.Parse("AccountYear=? and LiquidAssets.CustomerFrom.Oid=? and LiquidAssets.CurrencyName.ShortName<>'HUF'", GLOC.AccountYearOpen, GLOC.CustomersFrom.Oid))

            ' Account 491 of the opening year is the counterpart of every opening row.
            Dim FindCredit491Account As ChartOfAccounts = ObjectSpace1.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber='491' and AccountYear=?", GLOC.AccountYearOpen))

            If GLOC.GLMixed_AfterOpen Is Nothing Then
                GLOC.GLMixed_AfterOpen = ObjectSpace1.CreateObject(Of GLMixed)()
            Else
                ObjectSpace1.Delete(GLOC.GLMixed_AfterOpen.GLRows)
            End If

            ' The flag is changed in ObjectSpace1 and is only stored by the commit at the end.
            GLOC.IsOpenNew = True

            GLOC.GLMixed_AfterOpen = ObjectSpace1.CreateObject(Of GLMixed)()

            ' The opening document is dated 1 January of AccountYearOpen, in HUF at rate 1.
            GLOC.GLMixed_AfterOpen.CurrencyName = ObjectSpace1.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            GLOC.GLMixed_AfterOpen.CurrencyRate = 1.0
            GLOC.GLMixed_AfterOpen.CustomersFrom = GLOC.CustomersFrom
            GLOC.GLMixed_AfterOpen.DateCreated = New DateTime(CInt(GLOC.AccountYearOpen), 1, 1)
            GLOC.GLMixed_AfterOpen.DateExecution = New DateTime(CInt(GLOC.AccountYearOpen), 1, 1)
            GLOC.GLMixed_AfterOpen.DatePayment = New DateTime(CInt(GLOC.AccountYearOpen), 1, 1)
            GLOC.GLMixed_AfterOpen.DocumentNumber = String.Format("{0} - mérlegszámla nyitó", GLOC.ShortName)
            GLOC.GLMixed_AfterOpen.GLDocumentType = eGLDocumentType.eGLMixed
            GLOC.GLMixed_AfterOpen.GLOpenCloseHeader = GLOC
            GLOC.GLMixed_AfterOpen.IsEditable = False
            GLOC.GLMixed_AfterOpen.IsStorno = False
            GLOC.GLMixed_AfterOpen.NoteHeader = ""

            ' Progress counts one step per closing row.
            RaiseEvent InitWork(1, 1, GLOC.GLMixed_AfterClose_Ballance.GLRows.Count)


            For Each GLRows In GLOC.GLMixed_AfterClose_Ballance.GLRows
                RaiseEvent DoWork()
                Dim NewGLRows As GLRows = ObjectSpace1.CreateObject(Of GLRows)()
                NewGLRows.GLHeader = GLOC.GLMixed_AfterOpen
                NewGLRows.GLRowsGUID = Guid.NewGuid
                NewGLRows.AmountHUF = GLRows.AmountHUF
                NewGLRows.AmountDEV = GLRows.AmountDEV

                ' A closing row that credited 492 zeroed an account with a credit balance. The
                ' opening row therefore debits 491 and credits the account with the same number in
                ' the new year. Example: a closing row debiting 454 and crediting 492 with 300
                ' becomes a row debiting 491 and crediting the new-year 454 with 300.
                If GLRows.CreditChartOfAccounts.AccountNumber = 492 Then
                    NewGLRows.DebitChartOfAccounts = FindCredit491Account
                    NewGLRows.CreditChartOfAccounts = ObjectSpace1.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", GLRows.DebitChartOfAccounts.AccountNumber, GLOC.AccountYearOpen))
                Else
                    ' Otherwise the closed account had a debit balance, so the opening row credits
                    ' 491 and debits that account in the new year.
                    NewGLRows.CreditChartOfAccounts = FindCredit491Account
                    NewGLRows.DebitChartOfAccounts = ObjectSpace1.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", GLRows.CreditChartOfAccounts.AccountNumber, GLOC.AccountYearOpen))

                    ' When the debited account belongs to a foreign-currency liquid asset, its 1
                    ' January rate record is found or created. The record gets the closing row's
                    ' HUF and currency amounts. Matching is by account number, because the closing
                    ' row's account belongs to the old year.
                    For Each Liquid As LiquidAssetsYear In LiquidList

                        If NewGLRows.DebitChartOfAccounts.AccountNumber = Liquid.ChartOfAccounts.AccountNumber Then
                            Dim LiquidRate As LiquidAssetsRate = ObjectSpace1.FindObject(Of LiquidAssetsRate)(CriteriaOperator.Parse("DateExecution=? and LiquidAssets.Oid=?", New DateTime(CInt(GLOC.AccountYearOpen), 1, 1), Liquid.LiquidAssets.Oid))

                            If LiquidRate Is Nothing Then
                                LiquidRate = ObjectSpace1.CreateObject(Of LiquidAssetsRate)()
                            End If

                            LiquidRate.LiquidAssets = Liquid.LiquidAssets
                            LiquidRate.DateExecution = New DateTime(CInt(GLOC.AccountYearOpen), 1, 1)
                            LiquidRate.AmountHUF = GLRows.AmountHUF
                            LiquidRate.AmountDEV = GLRows.AmountDEV
                        End If

                    Next

                End If

                ' Fields common to every opening row; the note marks the row as coming from 491.
                NewGLRows.DateExecution = New DateTime(CInt(GLOC.AccountYearClose), 12, 31)
                NewGLRows.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow
                NewGLRows.NoteRows = "491 ->"
                NewGLRows.PartnerType = ePartnerType.eNotSet
                NewGLRows.TransactionType = eTransactionType.eNotSet

            Next

            RaiseEvent FinalWork()

            ' Commits before the loaders fill TrialBalanceHeaderAfterOpen, as the other actions
            ' do.
            ObjectSpace1.CommitChanges()
            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceNew(ObjectSpace1, GLOC.TrialBalanceHeaderAfterOpen)
            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceOpenClose(ObjectSpace1, GLOC.TrialBalanceHeaderAfterOpen)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HIBA !")
        Finally
            GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try

    End Sub

    ''' <summary>
    ''' Marks the dividend step done and loads TrialBalanceHeaderAfterDividend, which
    ''' aCloseAccountYearBallance then reads. Unlike the other actions, it raises no progress events
    ''' and does not refresh the view.
    ''' </summary>
    Private Sub aGenerateTrialBalanceDividend_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateTrialBalanceDividend.Execute
        Try

            GLOBAL_HAS_Audit = False
            Dim Assignment As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim ObjectSpace1 As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
            Dim GLOC As GLOpenCloseHeader = ObjectSpace1.GetObject(TryCast(View.SelectedObjects(0), GLOpenCloseHeader))

            GLOC.IsDividend = True

            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceNew(ObjectSpace1, GLOC.TrialBalanceHeaderAfterDividend)
            Call Frame.GetController(Of TrialBalanceVC)().LoadTrialBalanceOpenClose(ObjectSpace1, GLOC.TrialBalanceHeaderAfterDividend)

            ObjectSpace1.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HIBA !")
        Finally
            GLOBAL_HAS_Audit = True
        End Try
    End Sub

    ''' <summary>
    ''' Relinks year-end rows to live accounts. For rows of non-editable documents executed in
    ''' AccountYearClose, any debit or credit account marked deleted is replaced by an account with
    ''' the same number for that year, when one exists.
    ''' </summary>
    Private Sub aRepairBadGLRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRepairBadGLRows.Execute
        Try
            GLOBAL_HAS_Audit = False
            ' The persistence validation controller's Active item with an empty key is set to True
            ' here and again in Finally.
            Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)

            ' The header is taken from the view as it is, and only its AccountYearClose is used.
            Dim GLOC As GLOpenCloseHeader = TryCast(View.SelectedObjects(0), GLOpenCloseHeader)
            Dim ObjectSpace1 As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
            Dim UOW As UnitOfWork = New UnitOfWork(ObjectSpace1.Session.DataLayer)
            ' InTransaction evaluation makes the criteria also take changes pending in UOW into
            ' account.
            Dim GLRows As XPCollection(Of AlroNix.Module.GLRows) = New XPCollection(Of AlroNix.Module.GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, UOW, CriteriaOperator.Parse("GLHeader.IsEditable=False and GetYear(GLHeader.DateExecution)=?", GLOC.AccountYearClose))

            Dim Gl As GLRows
            Dim CoA As ChartOfAccounts

            RaiseEvent InitWork(1, 1, GLRows.Count)
            For Each Gl In GLRows

                RaiseEvent DoWork()

                ' The replacement is searched for in the year of the row's header DateExecution
                ' and by the deleted account's number. If no such account exists, the row keeps
                ' its old link.
                If Gl.DebitChartOfAccounts.IsDeleted Then
                    CoA = UOW.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", Gl.GLHeader.DateExecution.Year, Gl.DebitChartOfAccounts.AccountNumber))
                    If Not CoA Is Nothing Then
                        Gl.DebitChartOfAccounts = CoA
                    End If
                End If

                If Gl.CreditChartOfAccounts.IsDeleted Then
                    CoA = UOW.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", Gl.GLHeader.DateExecution.Year, Gl.CreditChartOfAccounts.AccountNumber))
                    If Not CoA Is Nothing Then
                        Gl.CreditChartOfAccounts = CoA
                    End If
                End If
            Next

            ' All relinks are saved in one commit of UOW.
            UOW.CommitChanges()

            RaiseEvent FinalWork()


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HIBA !")
        Finally
            GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
            Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
        End Try

    End Sub


    ''' <summary>
    ''' Progress protocol used by the long actions: InitWork(minimum, step, maximum) before a loop,
    ''' DoWork once per item, and FinalWork when done. FinalWork can arrive more than once, because
    ''' the Finally blocks raise it again.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

End Class
