' Builds and posts foreign-currency revaluation for a SpecTranRevaluation record through three
' chained actions. The generate action works in its own UnitOfWork: it deletes earlier result
' rows, values cash and bank balances as of the closing date, and groups PCIDetail entries into
' one row per partner, connection and GL account. The create action posts selected account rows as
' one GLMixed journal with one GLRows and one GLAccountsRevaluations link per row, and the remove
' action deletes such links with their rows. A link's existence makes later generation skip its GL
' account, so removing it makes the account eligible again.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo

Partial Public Class SpecTranRevaluationVC
    Inherits ViewController

    ''' <summary>
    ''' The generate action raises InitWork, then DoWork once per item, then FinalWork after the
    ''' commit, and does this twice: first for liquid assets, then for grouped account rows, each
    ''' time with minimum 1, step 1 and the item count as maximum.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
    Sub New()
        InitializeComponent()
        ' Registers the actions created in InitializeComponent, so it has to run after that call
        ' has filled components.
        RegisterActions(components)
    End Sub
   
    ''' <summary>
    ''' Rebuilds the results for the first selected SpecTranRevaluation. All reads and writes go
    ''' through a new UnitOfWork on the view's data layer, so they commit apart from the view's
    ''' object space and its pending edits.
    ''' </summary>
    Private Sub aGenerateSpecTranRevaluationQuery_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGenerateSpecTranRevaluationQuery.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _uow As New UnitOfWork(_ObjectSpace.Session.DataLayer)
        ' The record is reloaded by Oid so that it belongs to _uow; XPO objects from another
        ' session could not be assigned to the new rows created here.
        Dim vo As SpecTranRevaluation = _uow.GetObjectByKey(Of SpecTranRevaluation)((TryCast(View.SelectedObjects(0), SpecTranRevaluation)).Oid)

        ' Clearing the previous rows first lets the action be rerun without duplicating rows; the
        ' deletions stay pending until the first CommitChanges below.
        Dim ColDeleteRevaluationRowsAccounts As New XPCollection(Of SpecTranRevaluationRowsAccounts)(_uow, CriteriaOperator.Parse("SpecTranRevaluation=?", vo))
        _uow.Delete(ColDeleteRevaluationRowsAccounts)
        Dim ColDeleteRevaluationLiquidAssets As New XPCollection(Of SpecTranRevaluationLiquidAssets)(_uow, CriteriaOperator.Parse("SpecTranRevaluation=?", vo))
        _uow.Delete(ColDeleteRevaluationLiquidAssets)

        ' Only non-HUF cash and bank assets of the revaluing company in the revaluation's currency
        ' are revalued, because HUF balances have no rate difference.
        Dim ColLiquidAssets As New XPCollection(Of LiquidAssets)(_uow, CriteriaOperator.Parse("CurrencyName.ShortName <>'HUF' and CurrencyName=? and CustomerFrom=?", vo.CurrencyName, vo.CustomersFrom))
        Dim aLiquidAsset As LiquidAssets
        Dim aSpecTranRevaluationLiquidAssets As SpecTranRevaluationLiquidAssets
        ' Reset for every asset so a value left from the previous asset never reaches a row.
        Dim _BallanceDEV As Double = 0

        RaiseEvent InitWork(1, 1, ColLiquidAssets.Count)
        For Each aLiquidAsset In ColLiquidAssets
            RaiseEvent DoWork()
            _BallanceDEV = 0

            '+Insert egyenlegek devizában
            Select Case aLiquidAsset.LiquidAssetsType
                ' For bank assets a row is made for any nonzero foreign balance, while the cash
                ' branch first rounds to 4 decimals, so a cash residue such as 0.00003 makes no
                ' row.
                Case eLiquidAssetsType.NormalBank
                    _BallanceDEV = GetBallanceDEVBank(_uow, aLiquidAsset, vo.DateClose.Date)
                    If Not _BallanceDEV = 0 Then
                        aSpecTranRevaluationLiquidAssets = New SpecTranRevaluationLiquidAssets(_uow)
                        aSpecTranRevaluationLiquidAssets.SpecTranRevaluation = vo
                        aSpecTranRevaluationLiquidAssets.LiquidAssets = aLiquidAsset
                        aSpecTranRevaluationLiquidAssets.BallanceDEV = _BallanceDEV
                        aSpecTranRevaluationLiquidAssets.BallanceHUF = GetBallanceHUFBank(_uow, aLiquidAsset, vo.DateClose.Date)
                        ' Worked example: BallanceDEV 1000 at CurrencyRate 380 gives
                        ' BallanceHUF_Revaluation 380000; with a booked BallanceHUF of 375000,
                        ' DifferenceHUF is 375000 - 380000 = -5000. Booked minus revalued is the
                        ' sign convention, and these values are left unrounded.
                        aSpecTranRevaluationLiquidAssets.BallanceHUF_Revaluation = aSpecTranRevaluationLiquidAssets.BallanceDEV * vo.CurrencyRate
                        aSpecTranRevaluationLiquidAssets.DifferenceHUF = aSpecTranRevaluationLiquidAssets.BallanceHUF - aSpecTranRevaluationLiquidAssets.BallanceHUF_Revaluation
                    End If
                ' Asset types not listed in either Case make no row.
                Case eLiquidAssetsType.NormalCheckout, eLiquidAssetsType.DepositCheckout, eLiquidAssetsType.CurrencyCheckout
                    _BallanceDEV = GetBallanceDEVCassa(_uow, aLiquidAsset, vo.DateClose.Date)
                    If Not Math.Round(_BallanceDEV, 4, MidpointRounding.AwayFromZero) = 0 Then
                        aSpecTranRevaluationLiquidAssets = New SpecTranRevaluationLiquidAssets(_uow)
                        aSpecTranRevaluationLiquidAssets.SpecTranRevaluation = vo
                        aSpecTranRevaluationLiquidAssets.LiquidAssets = aLiquidAsset
                        aSpecTranRevaluationLiquidAssets.BallanceDEV = _BallanceDEV
                        aSpecTranRevaluationLiquidAssets.BallanceHUF = GetBallanceHUFCassa(_uow, aLiquidAsset, vo.DateClose.Date)
                        aSpecTranRevaluationLiquidAssets.BallanceHUF_Revaluation = aSpecTranRevaluationLiquidAssets.BallanceDEV * vo.CurrencyRate
                        aSpecTranRevaluationLiquidAssets.DifferenceHUF = aSpecTranRevaluationLiquidAssets.BallanceHUF - aSpecTranRevaluationLiquidAssets.BallanceHUF_Revaluation
                    End If
            End Select            
        Next
        ' Commits the deletions and liquid asset rows before the account phase starts, and
        ' FinalWork is raised only after the commit.
        _uow.CommitChanges()
        RaiseEvent FinalWork()

        ' Sums PCIDetail entries booked up to the closing day for the revaluing company in the
        ' revaluation's currency, leaving out entries with no customer, connection or GL account.
        ' Each group of customer, partner type, connection and GL account yields one row with
        ' summed amounts and balances and the latest document numbers and dates.
        Dim _Query = From _PCI As PCIDetail In New XPQuery(Of PCIDetail)(_uow) _
            Where _PCI.DateExecution.Date <= vo.DateClose.Date _
            And Not _PCI.Customers Is Nothing _
            And Not _PCI.ConnectInfo Is Nothing _
            And _PCI.CustomersFrom Is vo.CustomersFrom _
            And Not _PCI.CurrencyName_Account Is Nothing _
            And _PCI.CurrencyName_Account Is vo.CurrencyName _
            And Not _PCI.GLAccounts Is Nothing _
            Group By _PCI.Customers, _PCI.PartnerType, _PCI.ConnectInfo, _PCI.GLAccounts Into g = Group _
            Order By PartnerType, Customers, ConnectInfo _
            Select _
                Customers, _
                PartnerType, _
                ConnectInfo, _
                GLAccounts, _
                DocumentNumber = g.Max(Function(inv) inv.DocumentNumber), _
                RegistryNumber = g.Max(Function(inv) inv.RegistryNumber), _
                AmountHUF = g.Sum(Function(inv) inv.AmountHUF_Account), _
                AmountDEV = g.Sum(Function(inv) inv.AmountDEV_Account), _
                BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF), _
                BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV), _
                DatePayment = g.Max(Function(inv) inv.DatePayment_Account), _
                DateExecution = g.Max(Function(inv) inv.DateExecution_Account)

        ' The count is taken first so that the progress maximum equals the number of groups the
        ' loop will visit.
        RaiseEvent InitWork(1, 1, _Query.Count)
        For Each item In _Query

            RaiseEvent DoWork()
            ' A GLAccountsRevaluations link for the GL account means the create action has already
            ' posted it, so the group is skipped. The lookup matches only the GL account, not the
            ' partner or the revaluation.
            Dim aGLAccountsRevaluations As GLAccountsRevaluations = _uow.FindObject(Of GLAccountsRevaluations)(CriteriaOperator.Parse("GLAccounts=?", item.GLAccounts))
            If aGLAccountsRevaluations Is Nothing Then
                ' Groups whose foreign balance rounds to zero at 2 decimals, for example 0.004,
                ' make no row.
                If Not Math.Round(item.BallanceDEV, 2, MidpointRounding.AwayFromZero) = 0 Then
                    Dim aSpecTranRevaluationRowsAccounts As New SpecTranRevaluationRowsAccounts(_uow)
                    aSpecTranRevaluationRowsAccounts.SpecTranRevaluation = vo
                    aSpecTranRevaluationRowsAccounts.PartnerType = item.PartnerType
                    aSpecTranRevaluationRowsAccounts.Customers = item.Customers
                    aSpecTranRevaluationRowsAccounts.ConnectInfo = item.ConnectInfo
                    aSpecTranRevaluationRowsAccounts.CustomersFrom = vo.CustomersFrom
                    aSpecTranRevaluationRowsAccounts.BallanceDEV = item.BallanceDEV
                    aSpecTranRevaluationRowsAccounts.GLAccounts = item.GLAccounts
                    aSpecTranRevaluationRowsAccounts.BallanceHUF_Revaluation = Math.Round(item.BallanceDEV * vo.CurrencyRate, 4, MidpointRounding.AwayFromZero)

                    ' The booked rate is the average of the group: summed AmountHUF over summed
                    ' AmountDEV, so 760000 / 2000 gives 380. It stays 1 when AmountDEV sums to
                    ' zero, which keeps the division from failing.
                    aSpecTranRevaluationRowsAccounts.CurrencyRate_Account = 1
                    If Not item.AmountDEV = 0 Then aSpecTranRevaluationRowsAccounts.CurrencyRate_Account = Math.Round(item.AmountHUF / item.AmountDEV, 4, MidpointRounding.AwayFromZero)

                    aSpecTranRevaluationRowsAccounts.BallanceHUF = Math.Round(item.BallanceDEV * aSpecTranRevaluationRowsAccounts.CurrencyRate_Account, 4, MidpointRounding.AwayFromZero)
                    ' The difference is taken from the unrounded booked product and rounded once.
                    ' Example: BallanceDEV 500 at booked rate 380 and revaluation rate 390 gives
                    ' 190000 - 195000 = -5000, using the same sign convention as the liquid asset
                    ' rows.
                    aSpecTranRevaluationRowsAccounts.DifferenceHUF = Math.Round((item.BallanceDEV * aSpecTranRevaluationRowsAccounts.CurrencyRate_Account) - aSpecTranRevaluationRowsAccounts.BallanceHUF_Revaluation, 4, MidpointRounding.AwayFromZero)
                End If
            End If
        Next
        ' Saves the account rows, and FinalWork follows only after the save.
        _uow.CommitChanges()
        RaiseEvent FinalWork()

        ' The rows were saved through a separate session, so the view is refreshed to load them
        ' from the database.
        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub

    ''' <summary>
    ''' Returns the HUF balance of a cash asset: incoming minus outgoing HUF summed over every row
    ''' of each matched cash document, so 500000 in and 120000 out gives 380000.
    ''' </summary>
    Private Function GetBallanceHUFCassa(ByVal _uow As UnitOfWork, ByVal _LiquidAssets As LiquidAssets, ByVal _ToDate As Date) As Double
        ' The cutoff is the start of the day after the closing day, so entries booked during that
        ' day are counted. Only numbered cash documents are summed, and InTransaction also evaluates
        ' objects not yet committed in this unit of work.
        Dim GLCassaCollection As New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("LiquidAssets_Cassa=? and DateExecution<? and DocumentNumber<>''", _LiquidAssets, DateAdd(DateInterval.Minute, 1440, _ToDate.Date)))
        Dim aGLCassa As GLCassa
        Dim aGLRow As GLRows
        Dim BallanceHUFInAmount As Double = 0
        Dim BallanceHUFOutAmount As Double = 0

        For Each aGLCassa In GLCassaCollection
            For Each aGLRow In aGLCassa.GLRows
                BallanceHUFInAmount += aGLRow.InAmountHUF
                BallanceHUFOutAmount += aGLRow.OutAmountHUF
            Next
        Next
        Return BallanceHUFInAmount - BallanceHUFOutAmount

    End Function
    ''' <summary>
    ''' Uses the same document filter as the HUF cash function, so both balances of one asset come
    ''' from the same documents and only the foreign-currency columns differ.
    ''' </summary>
    Private Function GetBallanceDEVCassa(ByVal _uow As UnitOfWork, ByVal _LiquidAssets As LiquidAssets, ByVal _ToDate As Date) As Double
        Dim GLCassaCollection As New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("LiquidAssets_Cassa=? and DateExecution<? and DocumentNumber<>''", _LiquidAssets, DateAdd(DateInterval.Minute, 1440, _ToDate.Date)))
        Dim aGLCassa As GLCassa
        Dim aGLRow As GLRows
        Dim BallanceDEVInAmount As Double = 0
        Dim BallanceDEVOutAmount As Double = 0

        For Each aGLCassa In GLCassaCollection
            For Each aGLRow In aGLCassa.GLRows
                BallanceDEVInAmount += aGLRow.InAmountDEV
                BallanceDEVOutAmount += aGLRow.OutAmountDEV
            Next
        Next
        Return BallanceDEVInAmount - BallanceDEVOutAmount

    End Function

    ''' <summary>
    ''' Returns incoming minus outgoing HUF over every row of the matched bank documents. Unlike the
    ''' cash functions, the collection uses the constructor's default evaluation behaviour rather
    ''' than InTransaction.
    ''' </summary>
    Public Function GetBallanceHUFBank(ByVal _uow As UnitOfWork, ByVal _LiquidAssets As LiquidAssets, ByVal _ToDate As Date) As Double        
        ' Only bank documents with IsEditable=False are summed, up to the end of the closing day.
        Dim BankCollection As New XPCollection(Of GLBank)(_uow, CriteriaOperator.Parse("LiquidAssets_Main=? and DateExecution<? and IsEditable=False", _LiquidAssets, DateAdd(DateInterval.Minute, 1440, _ToDate.Date)))
        Dim aBank As GLBank
        Dim aGLRow As GLRows
        Dim BallanceHUFInAmount As Double = 0
        Dim BallanceHUFOutAmount As Double = 0

        For Each aBank In BankCollection
            For Each aGLRow In aBank.GLRows
                BallanceHUFInAmount += aGLRow.InAmountHUF
                BallanceHUFOutAmount += aGLRow.OutAmountHUF
            Next
        Next
        Return BallanceHUFInAmount - BallanceHUFOutAmount
    End Function
    ''' <summary>
    ''' Foreign-currency counterpart of GetBallanceHUFBank with the same filter, so both bank
    ''' balances of one asset cover the same documents.
    ''' </summary>
    Public Function GetBallanceDEVBank(ByVal _uow As UnitOfWork, ByVal _LiquidAssets As LiquidAssets, ByVal _ToDate As Date) As Double
        Dim BankCollection As New XPCollection(Of GLBank)(_uow, CriteriaOperator.Parse("LiquidAssets_Main=? and DateExecution<? and IsEditable=False", _LiquidAssets, DateAdd(DateInterval.Minute, 1440, _ToDate.Date)))
        Dim aBank As GLBank
        Dim aGLRow As GLRows
        Dim BallanceDEVInAmount As Double = 0
        Dim BallanceDEVOutAmount As Double = 0

        For Each aBank In BankCollection
            For Each aGLRow In aBank.GLRows
                BallanceDEVInAmount += aGLRow.InAmountDEV
                BallanceDEVOutAmount += aGLRow.OutAmountDEV
            Next
        Next
        Return BallanceDEVInAmount - BallanceDEVOutAmount
    End Function

    ''' <summary>
    ''' Opens the PCI details of the first selected account row's company, partner, partner type and
    ''' connection in a newly created object space, so the opened view does not share the current
    ''' view's pending changes.
    ''' </summary>
    Private Sub aViewPCIDSpecTranRevaluation_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewPCIDSpecTranRevaluation.Execute
        Dim _ObjectSpace_New As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim parItem As SpecTranRevaluationRowsAccounts = TryCast(View.SelectedObjects(0), SpecTranRevaluationRowsAccounts)
        ViewPDCI.ViewPDCIDetail(_ObjectSpace_New, Application, e, parItem.CustomersFrom, parItem.Customers, parItem.PartnerType, parItem.ConnectInfo)
    End Sub

    ''' <summary>
    ''' Posts every selected account row into a single GLMixed rate-difference document. The
    ''' revaluation record, and with it the closing date and rate, is taken from the first selected
    ''' row. The action throws before creating anything if the rate-difference parameter record or
    ''' its win or loss account for the closing year is missing.
    ''' </summary>
    Private Sub aCreateRevaluation_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateRevaluation.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim aUnitOfWork As New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim aItem As SpecTranRevaluationRowsAccounts
        Dim vo As SpecTranRevaluation = TryCast(View.SelectedObjects(0), SpecTranRevaluationRowsAccounts).SpecTranRevaluation
        Dim LineNote As String = ""
        Dim aGLMixed As GLMixed = Nothing
        Dim aGLRows As GLRows
        Dim _HUFBankChartOfAccount As ChartOfAccounts = Nothing
        Dim _DEVBankChartOfAccount As ChartOfAccounts = Nothing
        Dim _Controlling As Controlling = Nothing
        Dim aGLMixedNG As GLMixedNG
        Dim _BallanceHUF_Customer As Double = 1
        ' The always-true criteria takes whichever parameter record FindObject returns first.
        Dim aGLHeader_RateDiffParameter As GLHeader_RateDiffParameter = _ObjectSpace.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1"))

        If aGLHeader_RateDiffParameter Is Nothing Then Throw New Exception("*Nincs beállítva az átértékelési paraméter !")

        Dim ChartOfAccountRevaluationWin = aGLHeader_RateDiffParameter.GetChartOfAccounts(vo.DateClose.Year, eWinLoss.eRevaluationWin)
        Dim ChartOfAccountRevaluationLoss = aGLHeader_RateDiffParameter.GetChartOfAccounts(vo.DateClose.Year, eWinLoss.eRevaluationLoss)

        Dim ControllingRevaluationWin = aGLHeader_RateDiffParameter.Controlling_Revaluation_Win
        Dim ControllingRevaluationLoss = aGLHeader_RateDiffParameter.Controlling_Revaluation_Loss

        If ChartOfAccountRevaluationLoss Is Nothing Or ChartOfAccountRevaluationWin Is Nothing Then Throw New Exception("*Nincs beállítva az átértékelési paraméter !")


        Dim aCurrencyName As CurrencyName = Nothing
        Dim _OldDocumentType As Long = 0
        Dim _BankHUFDEbit As Double = 0
        Dim _BankHUFCredit As Double = 0
        Dim _BankDEVDebit As Double = 0
        Dim _BankDEVCredit As Double = 0

        aGLMixed = _ObjectSpace.CreateObject(Of GLMixed)()
        aGLMixed.CustomersFrom = vo.CustomersFrom
        ' A document number is generated only when a number generator record exists for the
        ' company and the new document has no number yet.
        aGLMixedNG = _ObjectSpace.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom=?", aGLMixed.CustomersFrom), True)
        If Not aGLMixedNG Is Nothing Then
            If aGLMixed.DocumentNumber = "" Then aGLMixed.DocumentNumber = aGLMixedNG.NumberGenerator.GetNewNumber(aGLMixedNG.NumberGenerator_Revaluation, "", "")
        End If

        aGLMixed.DateExecution = vo.DateClose.Date
        aGLMixed.DateCreated = vo.DateClose.Date
        aGLMixed.NoteHeader = "Devizás átértékelés"
        aGLMixed.GLDocumentType = eGLDocumentType.eGLRateDiff
        aGLMixed.IsEditable = False
        aGLMixed.IsStorno = False

        For Each aItem In View.SelectedObjects
            ' The document currency is set to HUF again for every row, since the posted amounts
            ' are HUF differences.
            aGLMixed.CurrencyName = _ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
            _BankDEVDebit = 0

            _BankHUFDEbit = 0
            _BankDEVCredit = 0
            _BankHUFCredit = 0

            ' Chooses the two accounts, the controlling entry and the debit or credit side from
            ' the partner type and the sign of the difference. A zero difference takes the Else
            ' branch. For any other partner type nothing here is set, so the accounts and
            ' controlling keep the previous item's values and both HUF amounts stay zero.
            Select Case aItem.PartnerType
                Case ePartnerType.ePayabels

                    If aItem.DifferenceHUF > 0 Then
                        _HUFBankChartOfAccount = aItem.Customers.CustomersGLParameters.GetChartOfAccounts(aGLMixed.DateExecution.Year, eVATMode.eIn)
                        _DEVBankChartOfAccount = ChartOfAccountRevaluationWin
                        _Controlling = ControllingRevaluationWin
                        ' This rounding uses the default to-even midpoint rule, not the
                        ' AwayFromZero rule used during generation.
                        _BankHUFDEbit = Math.Round(Math.Abs(aItem.DifferenceHUF), 2)
                    Else
                        _HUFBankChartOfAccount = ChartOfAccountRevaluationLoss
                        _DEVBankChartOfAccount = aItem.Customers.CustomersGLParameters.GetChartOfAccounts(aGLMixed.DateExecution.Year, eVATMode.eIn)
                        _Controlling = ControllingRevaluationLoss
                        _BankHUFCredit = Math.Round(Math.Abs(aItem.DifferenceHUF), 2)
                    End If
                Case ePartnerType.eReceivables
                    If aItem.DifferenceHUF > 0 Then
                        _HUFBankChartOfAccount = ChartOfAccountRevaluationLoss
                        _DEVBankChartOfAccount = aItem.Customers.CustomersGLParameters.GetChartOfAccounts(aGLMixed.DateExecution.Year, eVATMode.eOut)
                        _Controlling = ControllingRevaluationLoss
                        _BankHUFDEbit = Math.Round(Math.Abs(aItem.DifferenceHUF), 2)
                    Else
                        _HUFBankChartOfAccount = aItem.Customers.CustomersGLParameters.GetChartOfAccounts(aGLMixed.DateExecution.Year, eVATMode.eOut)
                        _DEVBankChartOfAccount = ChartOfAccountRevaluationWin
                        _Controlling = ControllingRevaluationWin
                        _BankHUFCredit = Math.Round(Math.Abs(aItem.DifferenceHUF), 2)
                    End If

            End Select

            aGLRows = _ObjectSpace.CreateObject(Of GLRows)()
            aGLRows.GLHeader = aGLMixed

            aGLRows.InAmountHUF = _BankHUFDEbit
            aGLRows.OutAmountHUF = _BankHUFCredit
            aGLRows.InAmountDEV = 0
            aGLRows.OutAmountDEV = 0

            ' Only the absolute difference is passed; which way it moves is carried by the order
            ' of the two accounts chosen above.
            aGLRows.AddGLRows(aGLMixed, _HUFBankChartOfAccount, _DEVBankChartOfAccount, 0, Math.Abs(aItem.DifferenceHUF), Nothing, aItem.Customers,
                                              Nothing, Nothing, "", Nothing, _Controlling, Nothing, Nothing, Nothing, aItem.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, eTransactionType.eNotSet, eCashType.ePartner, aItem.PartnerType)
            ' The link stores the account rate and the revaluation rate next to the posted row,
            ' and its existence makes the generate action skip this GL account.
            Dim aGLAccountsRevaluations As GLAccountsRevaluations = _ObjectSpace.CreateObject(Of GLAccountsRevaluations)()
            aGLAccountsRevaluations.GLAccounts = aItem.GLAccounts
            aGLAccountsRevaluations.GLRows = aGLRows
            aGLAccountsRevaluations.CurrencyRate_Revaluation = vo.CurrencyRate
            aGLAccountsRevaluations.CurrencyRate = aItem.CurrencyRate_Account

            ' Committing inside the loop stores the document, row and link before ReconfigurePCI
            ' runs. aUnitOfWork shares only the data layer, so it can read only what has already
            ' been saved.
            _ObjectSpace.CommitChanges()
            'Updating Sub class item in PCI
            GLFunctions.ReconfigurePCI(aUnitOfWork, aItem.CustomersFrom, aItem.Customers, aItem.PartnerType, aItem.ConnectInfo)
        Next

        ' Saves whatever is still pending in the object space after the last item.
        _ObjectSpace.CommitChanges()

    End Sub

    ''' <summary>
    ''' Deletes each selected link together with its posted row in one commit, which lets the next
    ''' generation include that GL account again; the GLMixed document itself is kept.
    ''' </summary>
    Private Sub aRemoveRevaluation_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRemoveRevaluation.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim aItem As GLAccountsRevaluations
        For Each aItem In View.SelectedObjects
            _ObjectSpace.Delete(aItem.GLRows)
            _ObjectSpace.Delete(aItem)
        Next
        _ObjectSpace.CommitChanges()
    End Sub
End Class
