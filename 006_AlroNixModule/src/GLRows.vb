' Holds one general-ledger posting row: a debit account and a credit account, amounts in HUF and
' DEV with their in/out and debit/credit splits, the partner, VAT and date data, and up to five
' analysis links (controlling, job number, unique object, cost place, cost holder) that may be
' required on save. A row belongs to a GLHeader, and several of its values come from that header:
' its document type picks the Rule5DforGL whose matrix decides which analysis links are required,
' and its execution date fills the row's date when the row has none. AddGLRows fills a row in one
' call, and DivideRows uses it to replace a base row with one new row per GLRowsDivideR line, then
' deletes the base row. Each save rebuilds the row's two GLDetails records (one per side) and sets
' GLRowsType from the account numbers. Deleting a row removes its GLDetails and clears
' GLRowsRateDiff on any row that points to it.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Shown under the FinancialTransactions navigation group. CreatableItem(False) keeps it off the
''' XAF "New" menu, so rows are usually made in code, as AddGLRows and DivideRows do.
''' </summary>
<DefaultClassOptions>
<NavigationItem("FinancialTransactions")>
<CreatableItem(False)>
Public Class GLRows
    Inherits BaseObject
    ''' <summary>
    ''' Backing field for the owning header. Rule5DMatrix, DivideRows, AfterConstruction and
    ''' OnSaving all read values through it.
    ''' </summary>
    Private _GLHeader As GLHeader
    Private _GLAccounts As GLAccounts
    ''' <summary>
    ''' The named association makes this the many side of the header-to-rows relation. Setting it
    ''' through SetPropertyValue lets XPO update the header's side of the link.
    ''' </summary>
    <Association("GLHeader", GetType(GLHeader))>
    Public Property GLHeader As GLHeader
        Get
            Return _GLHeader
        End Get
        Set(value As GLHeader)
            SetPropertyValue("GLHeader", _GLHeader, value)
        End Set
    End Property

    Private _DebitChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The lookup offers only accounts whose Children is null, so a debit can only be posted to an
    ''' account with no sub-accounts.
    ''' </summary>
    <DataSourceCriteria("isnull(Children)=True")>
    <RuleRequiredField("", DefaultContexts.Save)>
    Public Property DebitChartOfAccounts As ChartOfAccounts
        Get
            Return _DebitChartOfAccounts
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("DebitChartOfAccounts", _DebitChartOfAccounts, value)
        End Set
    End Property

    Private _CreditChartOfAccounts As ChartOfAccounts
    <RuleRequiredField("", DefaultContexts.Save)>
    Public Property CreditChartOfAccounts As ChartOfAccounts
        Get
            Return _CreditChartOfAccounts
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("CreditChartOfAccounts", _CreditChartOfAccounts, value)
        End Set
    End Property

    Private _AmountHUF As Double
    ''' <summary>
    ''' The amount is rounded to 4 decimals, midpoint away from zero, both when stored and when
    ''' read, so a value such as 12.345678 is kept and returned as 12.3457. The same rounding is
    ''' used by most amount properties below.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)>
    Public Property AmountHUF As Double
        Get
            Return Math.Round(_AmountHUF, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _AmountDEV As Double
    ''' <summary>
    ''' Amount in the second currency. It is rounded the same way as AmountHUF and, together with
    ''' it, gives CurrencyRate.
    ''' </summary>
    Public Property AmountDEV As Double
        Get
            Return Math.Round(_AmountDEV, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("AmountDEV", _AmountDEV, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _AmountDEVFIFO As Double = 0
    ''' <summary>
    ''' Hidden from the detail view and starts at 0. Nothing in this class sets it, so it keeps any
    ''' value assigned from outside.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public Property AmountDEVFIFO As Double
        Get
            Return Math.Round(_AmountDEVFIFO, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("AmountDEVFIFO", _AmountDEVFIFO, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _LiquidAssets As LiquidAssets
    Public Property LiquidAssets As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(value As LiquidAssets)
            SetPropertyValue("LiquidAssets", _LiquidAssets, value)
        End Set
    End Property

    Private _Customer As Customers
    Public Property Customer As Customers
        Get
            Return _Customer
        End Get
        Set(value As Customers)
            SetPropertyValue("Customer", _Customer, value)
        End Set
    End Property

    Private _DateVAT As Date
    Public Property DateVAT As Date
        Get
            Return _DateVAT
        End Get
        Set(value As Date)
            SetPropertyValue("DateVAT", _DateVAT, value)
        End Set
    End Property

    Private _DateExecution As Date
    Public Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _VAT As VAT
    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property

    Private _NoteRows As String
    ''' <summary>
    ''' Size(-1) maps the note to an unlimited-length text column instead of XPO's default string
    ''' size.
    ''' </summary>
    <Size(-1)>
    Public Property NoteRows As String
        Get
            Return _NoteRows
        End Get
        Set(value As String)
            SetPropertyValue("NoteRows", _NoteRows, value)
        End Set
    End Property

    Private _RowIndex As Long
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _Controlling As Controlling
    ''' <summary>
    ''' ImmediatePostData sends a new choice to the object at once, so rules and views that depend
    ''' on it refresh. The lookup lists only entries with IsParent=False. The value is required only
    ''' when the header's Rule5DMatrix has RequireControlling set and Require5DValidation is true
    ''' for this row's accounts.
    ''' </summary>
    <ImmediatePostData(True), DataSourceCriteria("IsParent=False")>
    <RuleRequiredField("GLRows-Controlling", DefaultContexts.Save, TargetCriteria:="Rule5DMatrix.RequireControlling=True and Require5DValidation=True")>
    Public Property Controlling As Controlling
        Get
            Return _Controlling
        End Get
        Set(value As Controlling)
            SetPropertyValue("Controlling", _Controlling, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
            End If
        End Set
    End Property

    Private _JobNumberObjects As JobNumberObjects
    ''' <summary>
    ''' Required on save only when the matrix's RequireJobNumberObjects flag is true and
    ''' Require5DValidation allows checking. If there is no header or no matching rule, Rule5DMatrix
    ''' is Nothing and the criteria never turns true, so the rule does not fire.
    ''' </summary>
    <RuleRequiredField("GLRows-JobNumberObjects", DefaultContexts.Save, TargetCriteria:="Rule5DMatrix.RequireJobNumberObjects=True and Require5DValidation=True")>
    Public Property JobNumberObjects As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(value As JobNumberObjects)
            SetPropertyValue("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    Private _UniqueObjects As UniqueObjects
    ''' <summary>
    ''' Same conditional requirement, driven by the matrix's RequireUniqueObjects flag.
    ''' </summary>
    <RuleRequiredField("GLRows-UniqueObjects", DefaultContexts.Save, TargetCriteria:="Rule5DMatrix.RequireUniqueObjects=True and Require5DValidation=True")>
    Public Property UniqueObjects As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    Private _CostPlace As CostPlace
    ''' <summary>
    ''' Same conditional requirement, driven by the matrix's RequireCostPlace flag.
    ''' </summary>
    <RuleRequiredField("GLRows-CostPlace", DefaultContexts.Save, TargetCriteria:="Rule5DMatrix.RequireCostPlace=True and Require5DValidation=True")>
    Public Property CostPlace As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(value As CostPlace)
            SetPropertyValue("CostPlace", _CostPlace, value)
        End Set
    End Property

    Private _CostHolder As CostHolder
    ''' <summary>
    ''' Same conditional requirement, driven by the matrix's RequireCostHolder flag.
    ''' </summary>
    <RuleRequiredField("GLRows-CostHolder", DefaultContexts.Save, TargetCriteria:="Rule5DMatrix.RequireCostHolder=True and Require5DValidation=True")>
    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the UI and recalculated on every read. It finds the Rule5DforGL whose
    ''' GLDocumentType equals the header's type and returns that rule's matrix, or Nothing when the
    ''' row has no header or no rule matches. The five RuleRequiredField criteria above read it.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Rule5DMatrix As Rule5DMatrix
        Get
            If Me.GLHeader Is Nothing Then Return Nothing
            ' FindObject returns a single match. If several rules share a document type, only one
            ' of them decides the requirements.
            Dim _ObjectRule = Session.FindObject(Of Rule5DforGL)(DevExpress.Data.Filtering.CriteriaOperator.Parse("GLDocumentType=?", Me.GLHeader.GLDocumentType))
            If _ObjectRule IsNot Nothing Then
                Return _ObjectRule.Rule5DMatrix
            Else
                Return Nothing
            End If
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property Require5DValidation() As Boolean
        Get
            ' Starts as true and turns false when either account number is exactly 599, 491, 492
            ' or 493, which switches off all five analysis requirements for the row. For example,
            ' a credit of "491" gives false and the debit check is skipped. A credit of "4911"
            ' does not match, so the debit account then decides. A missing account on either side
            ' is simply not checked.
            Dim _defaultValue As Boolean = True

            If _defaultValue = True AndAlso CreditChartOfAccounts IsNot Nothing Then
                Select Case CreditChartOfAccounts.AccountNumber
                    Case "599", "491", "492", "493"
                        _defaultValue = False
                        Exit Select
                    Case Else
                        _defaultValue = True
                End Select
            End If
            If _defaultValue = True AndAlso DebitChartOfAccounts IsNot Nothing Then
                Select Case DebitChartOfAccounts.AccountNumber
                    Case "599", "491", "492", "493"
                        _defaultValue = False
                        Exit Select
                    Case Else
                        _defaultValue = True
                End Select
            End If
            Return _defaultValue

        End Get
    End Property
    ''' <summary>
    ''' Starts empty rather than Nothing. The setter trims spaces at both ends, and VB's trim
    ''' functions turn Nothing into an empty string, so assigning Nothing stores "".
    ''' </summary>
    Private _ConnectInfo As String = ""
    Public Property ConnectInfo As String
        Get
            Return _ConnectInfo
        End Get
        Set(value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, LTrim(RTrim(value)))
        End Set
    End Property

    Private _PartnerType As ePartnerType
    Public Property PartnerType As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(value As ePartnerType)
            SetPropertyValue("PartnerType", _PartnerType, value)
        End Set
    End Property

    ''' <summary>
    ''' Separate debit-side and credit-side amounts. The HUF pair is rounded to 4 decimals like
    ''' AmountHUF, while the DEV pair stores values exactly as given.
    ''' </summary>
    Private _DebitAmountHUF As Double = 0
    Private _CreditAmountHUF As Double = 0
    Private _DebitAmountDEV As Double = 0
    Private _CreditAmountDEV As Double = 0
    Public Property DebitAmountHUF As Double
        Get
            Return Math.Round(_DebitAmountHUF, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("DebitAmountHUF", _DebitAmountHUF, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Public Property CreditAmountHUF As Double
        Get
            Return Math.Round(_CreditAmountHUF, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("CreditAmountHUF", _CreditAmountHUF, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Public Property DebitAmountDEV As Double
        Get
            Return _DebitAmountDEV
        End Get
        Set(value As Double)
            SetPropertyValue("DebitAmountDEV", _DebitAmountDEV, value)
        End Set
    End Property

    Public Property CreditAmountDEV As Double
        Get
            Return _CreditAmountDEV
        End Get
        Set(value As Double)
            SetPropertyValue("CreditAmountDEV", _CreditAmountDEV, value)
        End Set
    End Property

    Private _GLRowsTypeVAT As eGLRowsTypeVAT
    Public Property GLRowsTypeVAT As eGLRowsTypeVAT
        Get
            Return _GLRowsTypeVAT
        End Get
        Set(value As eGLRowsTypeVAT)
            SetPropertyValue("GLRowsTypeVAT", _GLRowsTypeVAT, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifier shared by rows that belong together. DivideRows copies the base row's value onto
    ''' every row it creates.
    ''' </summary>
    Private _GLRowsGUID As Guid
    Public Property GLRowsGUID As Guid
        Get
            Return _GLRowsGUID
        End Get
        Set(value As Guid)
            SetPropertyValue("GLRowsGUID", _GLRowsGUID, value)
        End Set
    End Property

    Private _InAmountHUF As Double = 0
    ''' <summary>
    ''' Incoming HUF amount. DivideRows sets it when the liquid asset's account is on the debit side
    ''' of the base row.
    ''' </summary>
    Public Property InAmountHUF As Double
        Get
            Return Math.Round(_InAmountHUF, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("InAmountHUF", _InAmountHUF, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _OutAmountHUF As Double = 0
    ''' <summary>
    ''' Outgoing HUF amount. DivideRows sets it when the liquid asset's account is on the credit
    ''' side, and for every row of a mixed document.
    ''' </summary>
    Public Property OutAmountHUF As Double
        Get
            Return Math.Round(_OutAmountHUF, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("OutAmountHUF", _OutAmountHUF, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _InAmountDEV As Double = 0
    Public Property InAmountDEV As Double
        Get
            Return Math.Round(_InAmountDEV, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("InAmountDEV", _InAmountDEV, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _OutAmountDEV As Double = 0
    Public Property OutAmountDEV As Double
        Get
            Return Math.Round(_OutAmountDEV, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("OutAmountDEV", _OutAmountDEV, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    ''' <summary>
    ''' Starts empty. Nothing in this class sets or checks it beyond storing the value.
    ''' </summary>
    Private _ImportID As String = ""
    Public Property ImportID As String
        Get
            Return _ImportID
        End Get
        Set(value As String)
            SetPropertyValue("ImportID", _ImportID, value)
        End Set
    End Property

    Private _CashType As eCashType
    Public Property CashType As eCashType
        Get
            Return _CashType
        End Get
        Set(value As eCashType)
            SetPropertyValue("CashType", _CashType, value)
        End Set
    End Property

    Private _TransactionType As eTransactionType
    Public Property TransactionType As eTransactionType
        Get
            Return _TransactionType
        End Get
        Set(value As eTransactionType)
            SetPropertyValue("TransactionType", _TransactionType, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1 and is stored without rounding. Unlike CurrencyRate, it is not derived from the
    ''' amounts.
    ''' </summary>
    Private _CurrencyRate2 As Double = 1
    Public Property CurrencyRate2 As Double
        Get
            Return _CurrencyRate2
        End Get
        Set(value As Double)
            SetPropertyValue("CurrencyRate2", _CurrencyRate2, value)
        End Set
    End Property

    Private _InAmountDEV2 As Double = 0
    ''' <summary>
    ''' Second-currency in/out amounts, rounded to 4 decimals like the other amounts.
    ''' </summary>
    Public Property InAmountDEV2 As Double
        Get
            Return Math.Round(_InAmountDEV2, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("InAmountDEV2", _InAmountDEV2, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _OutAmountDEV2 As Double = 0
    Public Property OutAmountDEV2 As Double
        Get
            Return Math.Round(_OutAmountDEV2, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue("OutAmountDEV2", _OutAmountDEV2, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Private _CurrencyName2 As CurrencyName

    Private _GLRowsType As eGLRowsType
    ''' <summary>
    ''' OnSaving always overwrites this value, so anything set before a save is replaced.
    ''' </summary>
    Public Property GLRowsType As eGLRowsType
        Get
            Return _GLRowsType
        End Get
        Set(value As eGLRowsType)
            SetPropertyValue("GLRowsType", _GLRowsType, value)
        End Set
    End Property

    ''' <summary>
    ''' Self-reference to another GLRows row, hidden from all views. OnDeleting clears it on rows
    ''' that point to a row being deleted, so no row keeps a link to a deleted one.
    ''' </summary>
    Private _GLRowsRateDiff As GLRows
    <VisibleInDetailView(False), VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property GLRowsRateDiff As GLRows
        Get
            Return _GLRowsRateDiff
        End Get
        Set(value As GLRows)
            SetPropertyValue("GLRowsRateDiff", _GLRowsRateDiff, value)
        End Set
    End Property

    Private _InvoiceRows As InvoiceRows
    ''' <summary>
    ''' Link to an invoice row, hidden from all views and not used elsewhere in this class.
    ''' </summary>
    <VisibleInDetailView(False), VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property InvoiceRows As InvoiceRows
        Get
            Return _InvoiceRows
        End Get
        Set(value As InvoiceRows)
            SetPropertyValue("InvoiceRows", _InvoiceRows, value)
        End Set
    End Property

    Private _RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
    ''' <summary>
    ''' Link to a financial-controlling registry row, hidden from all views.
    ''' </summary>
    <VisibleInDetailView(False), VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
        Get
            Return _RegistryRowsFinancialControlling
        End Get
        Set(value As RegistryRowsFinancialControlling)
            SetPropertyValue("RegistryRowsFinancialControlling", _RegistryRowsFinancialControlling, value)
        End Set
    End Property
    '''--------------------------------------------------------------------------Bank Import
    Private _BankImportHeaderSumDetail As BankImportHeaderSumDetail
    ''' <summary>
    ''' Link to the bank-import summary detail that produced this row.
    ''' </summary>
    Public Property BankImportHeaderSumDetail As BankImportHeaderSumDetail
        Get
            Return _BankImportHeaderSumDetail
        End Get
        Set(value As BankImportHeaderSumDetail)
            SetPropertyValue("BankImportHeaderSumDetail", _BankImportHeaderSumDetail, value)
        End Set
    End Property
    '''--------------------------------------------------------------------------Bank Import
    Public ReadOnly Property CurrencyRate As Double
        Get
            ' The rate comes from the rounded amounts: AmountHUF 40000 with AmountDEV 100 gives
            ' 400. When AmountDEV is 0, the rate is 1 instead of a division by zero.
            If AmountDEV <> 0 Then
                Return AmountHUF / AmountDEV
            Else
                Return 1
            End If
        End Get
    End Property
    ''' <summary>
    ''' XPO needs this session constructor to create and load rows.
    ''' </summary>
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Fills the row in one call. It assigns through the property setters, so amounts are rounded
    ''' and ConnectInfo is trimmed. The DEV amount comes before the HUF amount in the parameter
    ''' list. DateExecution, RowIndex and the debit/credit and in/out amounts are left unchanged.
    ''' </summary>
    Public Sub AddGLRows(p_GLHeader As GLHeader, p_DebitChartOfAccounts As ChartOfAccounts, p_CreditChartOfAccounts As ChartOfAccounts, p_AmountDEV As Double, p_AmountHUF As Double, p_LiquidAssets As LiquidAssets, p_Customer As Customers, p_DateVAT As Date, p_VAT As VAT, p_NoteRows As String, p_UniqueObjects As UniqueObjects, p_Controlling As Controlling, p_JobNumberOBjects As JobNumberObjects, p_CostPlace As CostPlace, p_CostHolder As CostHolder, p_ConnectInfo As String, p_GLRowsTypeVAT As eGLRowsTypeVAT, p_GLRowsGUID As Guid, Optional p_TransactionType As eTransactionType = eTransactionType.eNotSet, Optional p_CashType As eCashType = eCashType.eNormal, Optional p_PartnerType As ePartnerType = ePartnerType.eNotSet)
        TransactionType = p_TransactionType
        Me.GLHeader = p_GLHeader
        DebitChartOfAccounts = p_DebitChartOfAccounts
        CreditChartOfAccounts = p_CreditChartOfAccounts
        AmountDEV = p_AmountDEV
        AmountHUF = p_AmountHUF
        Me.LiquidAssets = p_LiquidAssets
        Customer = p_Customer
        DateVAT = p_DateVAT
        Me.VAT = p_VAT
        NoteRows = p_NoteRows
        Me.UniqueObjects = p_UniqueObjects
        Me.Controlling = p_Controlling
        Me.JobNumberObjects = p_JobNumberOBjects
        Me.CostPlace = p_CostPlace
        Me.CostHolder = p_CostHolder
        ConnectInfo = p_ConnectInfo
        GLRowsTypeVAT = p_GLRowsTypeVAT
        GLRowsGUID = p_GLRowsGUID
        CashType = p_CashType
        PartnerType = p_PartnerType
    End Sub
    ''' <summary>
    ''' Replaces p_GLRowsBase with one new row per GLRowsDivideR line of p_GLRowsDivideH, all
    ''' created in _ocur, then deletes the base row. With p_WithCommit, it commits after each new
    ''' row and once more at the end, then runs GLFunctions.ReconfigurePCI for payable or receivable
    ''' rows. A Nothing base row does nothing.
    ''' </summary>
    Public Sub DivideRows(_ocur As XPObjectSpace, p_GLRowsBase As GLRows, p_GLRowsDivideH As GLRowsDivideH, Optional p_WithCommit As Boolean = False)
        Dim _gl As GLHeader
        Dim _GLBank As GLBank
        Dim _GLCassa As GLCassa
        Dim _GLCompensation As GLCompensation
        Dim _GLRows As GLRows

        Dim _DebitChartOfAccounts As ChartOfAccounts = Nothing
        Dim _CreditChartOfAccounts As ChartOfAccounts = Nothing
        Dim _LiquidAssets As LiquidAssets = Nothing
        Dim _PartnerFrom As CustomersFrom = Nothing
        Dim _Partner As Customers = Nothing
        Dim _ConnectInfo As String = ""
        Dim _PartnerType As ePartnerType = ePartnerType.eNotSet
        If p_GLRowsBase IsNot Nothing Then
            _gl = p_GLRowsBase.GLHeader
            ' Partner data is copied before the base row is deleted, so the final ReconfigurePCI
            ' call can still use it after the deletion is committed.
            If p_GLRowsBase.PartnerType = ePartnerType.ePayabels Or p_GLRowsBase.PartnerType = ePartnerType.eReceivables Then
                _PartnerFrom = p_GLRowsBase.GLHeader.CustomersFrom
                _Partner = p_GLRowsBase.Customer
                _PartnerType = p_GLRowsBase.PartnerType
                _ConnectInfo = p_GLRowsBase.ConnectInfo
            End If
            ' Only bank, cash, compensation and mixed documents are split. For any other type, no
            ' row is created or deleted, but the final commit still runs when p_WithCommit is set.
            If p_GLRowsBase.GLHeader.GLDocumentType = eGLDocumentType.eGLBank Or _
               p_GLRowsBase.GLHeader.GLDocumentType = eGLDocumentType.eGLCassa Or _
                p_GLRowsBase.GLHeader.GLDocumentType = eGLDocumentType.eGLCompensation Or _
                 p_GLRowsBase.GLHeader.GLDocumentType = eGLDocumentType.eGLMixed Then
                Select Case p_GLRowsBase.GLHeader.GLDocumentType
                    Case eGLDocumentType.eGLBank
                        ' Passing True to FindObject also searches objects in the object space
                        ' that are not yet saved. The header must exist as the matching subtype,
                        ' because its liquid asset is read straight away.
                        _GLBank = _ocur.FindObject(Of GLBank)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", p_GLRowsBase.GLHeader.Oid), True)
                        _LiquidAssets = _GLBank.LiquidAssets_Main
                    Case eGLDocumentType.eGLCassa
                        _GLCassa = _ocur.FindObject(Of GLCassa)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", p_GLRowsBase.GLHeader.Oid), True)
                        _LiquidAssets = _GLCassa.LiquidAssets_Cassa
                    Case eGLDocumentType.eGLCompensation
                        _GLCompensation = _ocur.FindObject(Of GLCompensation)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", p_GLRowsBase.GLHeader.Oid), True)
                        _LiquidAssets = _GLCompensation.LiquidAssets_Main
                End Select
                For Each _row As GLRowsDivideR In p_GLRowsDivideH.GLRowsDivideR
                    _GLRows = _ocur.CreateObject(Of GLRows)()
                    _GLRows.GLHeader = _gl
                    If p_GLRowsBase.GLHeader.GLDocumentType <> eGLDocumentType.eGLMixed Then
                        ' The liquid asset's account for the header's execution year is compared
                        ' with the base row's account numbers. If it matches the debit, each new
                        ' row debits that account and credits the divide line's account, or the
                        ' divide header's base credit account when the line has none, and the
                        ' amounts go to InAmount. If it matches the credit, the sides are reversed
                        ' and the amounts go to OutAmount. If it matches neither, the accounts
                        ' keep the values set on an earlier pass.
                        If _LiquidAssets.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, 0).AccountNumber = p_GLRowsBase.DebitChartOfAccounts.AccountNumber Then
                            _DebitChartOfAccounts = _LiquidAssets.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, 0)
                            If _row.ChartOfAccounts IsNot Nothing Then
                                _CreditChartOfAccounts = _row.ChartOfAccounts
                            Else
                                _CreditChartOfAccounts = p_GLRowsDivideH.GLRowsBase.CreditChartOfAccounts
                            End If
                            _GLRows.InAmountDEV = _row.AmountDEV
                            _GLRows.InAmountHUF = _row.AmountHUF
                        ElseIf _LiquidAssets.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, 0).AccountNumber = p_GLRowsBase.CreditChartOfAccounts.AccountNumber Then
                            _CreditChartOfAccounts = _LiquidAssets.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, 0)
                            If _row.ChartOfAccounts IsNot Nothing Then
                                _DebitChartOfAccounts = _row.ChartOfAccounts
                            Else
                                _DebitChartOfAccounts = p_GLRowsDivideH.GLRowsBase.DebitChartOfAccounts
                            End If
                            _GLRows.OutAmountDEV = _row.AmountDEV
                            _GLRows.OutAmountHUF = _row.AmountHUF
                        End If
                    End If
                    ' Mixed documents take both accounts straight from the divide line, always
                    ' record OutAmount, and get no liquid asset. Because _LiquidAssets is reset
                    ' here, it stays Nothing for all later lines.
                    If p_GLRowsBase.GLHeader.GLDocumentType = eGLDocumentType.eGLMixed Then
                        _DebitChartOfAccounts = _row.DebitChartOfAccounts
                        _CreditChartOfAccounts = _row.CreditChartOfAccounts
                        _GLRows.OutAmountDEV = _row.AmountDEV
                        _GLRows.OutAmountHUF = _row.AmountHUF
                        _LiquidAssets = Nothing
                    End If
                    ' The accounts and analysis objects are brought into _ocur before they are
                    ' assigned. VAT is left empty, DateVAT takes the header's execution date, and
                    ' the GUID, transaction, cash and partner types come from the base row. Every
                    ' new row is marked as a net row.
                    _GLRows.AddGLRows(_gl, _ocur.GetObject(Of ChartOfAccounts)(_DebitChartOfAccounts), _ocur.GetObject(Of ChartOfAccounts)(_CreditChartOfAccounts), _row.AmountDEV, _row.AmountHUF, _LiquidAssets, _ocur.GetObject(Of Customers)(_row.Customers), _gl.DateExecution, Nothing, _ocur.GetObject(Of String)(_row.NoteRows), _ocur.GetObject(Of UniqueObjects)(_row.UniqueObjects), _ocur.GetObject(Of Controlling)(_row.Controlling), _ocur.GetObject(Of JobNumberObjects)(_row.JobNumberObjects), _ocur.GetObject(Of CostPlace)(_row.CostPlace), _ocur.GetObject(Of CostHolder)(_row.CostHolder), _row.ConnectInfo, eGLRowsTypeVAT.eNettoRow, p_GLRowsBase.GLRowsGUID, p_GLRowsBase.TransactionType, p_GLRowsBase.CashType, p_GLRowsBase.PartnerType)
                    ' Each new row is committed before ReconfigurePCI runs. ReconfigurePCI works
                    ' in a separate UnitOfWork on the same data layer, so it can only see data
                    ' that has already been committed.
                    If p_WithCommit Then
                        _ocur.CommitChanges()
                        If _GLRows.PartnerType = ePartnerType.ePayabels Or _GLRows.PartnerType = ePartnerType.eReceivables Then
                            Using _uow As New UnitOfWork(_ocur.Session.DataLayer)
                                GLFunctions.ReconfigurePCI(_uow, _gl.CustomersFrom, _GLRows.Customer, _GLRows.PartnerType, _GLRows.ConnectInfo)
                            End Using
                        End If
                    End If
                Next
                ' The delete is recorded in the object space and reaches the database on the next
                ' commit, when OnDeleting removes the base row's details.
                _ocur.Delete(p_GLRowsBase)
            End If
            ' This commit stores the base row's deletion, and then reconfigures the partner data
            ' captured from the base row.
            If p_WithCommit Then
                _ocur.CommitChanges()
                If _PartnerType = ePartnerType.ePayabels Or _PartnerType = ePartnerType.eReceivables Then
                    Using _uow As New UnitOfWork(_ocur.Session.DataLayer)
                        GLFunctions.ReconfigurePCI(_uow, _PartnerFrom, _Partner, _PartnerType, _ConnectInfo)
                    End Using
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs once when a new row is created. It copies the header's execution date only when a
    ''' header is already set and its date is not the default empty Date.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        If GLHeader IsNot Nothing Then
            If GLHeader.DateExecution = #12:00:00 AM# Then
            Else
                DateExecution = GLHeader.DateExecution
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs on every save. It first removes all GLDetails of this row. If the row itself is not
    ''' being deleted, it creates two new ones, a debit detail marked "T" and a credit detail marked
    ''' "K", each with the row's full amounts. It then sets GLRowsType from the account numbers and
    ''' fills a missing execution date from the header.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' ConnectInfo is guaranteed not to be Nothing when stored.
        If ConnectInfo Is Nothing Then ConnectInfo = ""
        Dim _GLDetails As XPCollection(Of GLDetails)
        ' Törlés
        _GLDetails = New XPCollection(Of GLDetails)(Session, CriteriaOperator.Parse("GLRows.Oid=?", Oid))
        Session.Delete(_GLDetails)
        ' A row that is being deleted only has its details removed, with no replacements and no
        ' type or date update.
        If Not Session.IsObjectToDelete(Me) Then
            Dim _gld = New GLDetails(Session)
            With _gld
                .GLRows = Me
                .AmountDEV = AmountDEV
                .AmountHUF = AmountHUF
                .Side = "T"
                .ChartOfAccounts = DebitChartOfAccounts
            End With
            Dim _credit = New GLDetails(Session)
            With _credit
                .GLRows = Me
                .AmountDEV = AmountDEV
                .AmountHUF = AmountHUF
                .Side = "K"
                .ChartOfAccounts = CreditChartOfAccounts
            End With
            ' GLRowsType beállítása
            Me.GLRowsType = eGLRowsType.eNormal
            ' Account numbers are matched by prefix. A row touching 4915 becomes eOpen and one
            ' touching 4920 becomes eClose. The 492 test runs second, so a row with 491 on one
            ' side and 492 on the other ends up as eClose. Both accounts must be set for either
            ' test to run.
            If CreditChartOfAccounts IsNot Nothing AndAlso DebitChartOfAccounts IsNot Nothing Then
                If CreditChartOfAccounts.AccountNumber Like "491*" Or DebitChartOfAccounts.AccountNumber Like "491*" Then Me.GLRowsType = eGLRowsType.eOpen
                If CreditChartOfAccounts.AccountNumber Like "492*" Or DebitChartOfAccounts.AccountNumber Like "492*" Then Me.GLRowsType = eGLRowsType.eClose
            End If
            ' A row saved with the default empty Date takes its header's execution date. If there
            ' is no header, it stays empty.
            If DateExecution = #12:00:00 AM# Then
                If GLHeader IsNot Nothing Then
                    DateExecution = GLHeader.DateExecution
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Deleting a row first removes its GLDetails. It then finds every row whose GLRowsRateDiff
    ''' points to this one, sets that link to Nothing and saves that row, so no saved row refers to
    ''' the deleted one.
    ''' </summary>
    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()
        Dim _GLDetails = New XPCollection(Of GLDetails)(Session, CriteriaOperator.Parse("GLRows.Oid=?", Oid))
        Session.Delete(_GLDetails)
        Dim _GLRows = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLRowsRateDiff=?", Me))
        For Each _gr In _GLRows
            _gr.GLRowsRateDiff = Nothing
            _gr.Save()
        Next
    End Sub

    Protected Overrides Sub OnDeleted()
        MyBase.OnDeleted()
        On Error Resume Next
        If PartnerType <> ePartnerType.eNotSet Then

        End If
    End Sub
End Class
