' Models a bank-account ledger document: the user picks a liquid-assets account and fills in
' non-persistent row_ entry fields (transaction type, partner group, chart of accounts, amounts,
' rates and a second currency), and the setters cascade into each other to derive the remaining
' fields. Every cascade is skipped while the session is loading or saving, so values read from
' storage are not recomputed. The class-level appearance rules hide or disable entry editors and
' actions by transaction type, by whether the document is still editable, and by whether the
' account and second currency are HUF. Validation rules in the aToTable_GLBank_Contexts context
' enforce the matching required values. Choosing the account sums opening balances from earlier
' finalized documents of that account, RecalculateTotal sums this document's GLRows, and CloseHUF
' and CloseDEV combine the two.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo

<DefaultClassOptions()>
<AppearanceAttribute("Hide properties if Correction", AppearanceItemType:="ViewItem", TargetItems:="row_AmountDEV;row_CurrencyRate2;row_CurrencyRate;row_CurrencyName2;row_AmountDEV2", Criteria:="row_TransactionType in (5,6)", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide row_AmountDEV in GLBank", AppearanceItemType:="ViewItem", TargetItems:="row_AmountDEV", Criteria:="LiquidAssets_Main.CurrencyName.ShortName = 'HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide row_CurrencyRate  in GLBank", TargetItems:="row_CurrencyRate", Criteria:="LiquidAssets_Main.CurrencyName.ShortName = 'HUF' and row_CurrencyName2.ShortName='HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide row_CurrencyRate2  in GLBank", TargetItems:="row_CurrencyRate2", Criteria:="LiquidAssets_Main.CurrencyName.ShortName =  row_CurrencyName2.ShortName", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide row_CurrencyRate2  in GLBank and HUF", TargetItems:="row_CurrencyRate2", Criteria:="LiquidAssets_Main.CurrencyName.ShortName ='HUF' or row_CurrencyName2.ShortName='HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("ChartOfAccounts-hide", TargetItems:="row_ChartOfAccounts", Criteria:="row_TransactionType in (0,1) OR IsEditable=False", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Normal transactions hide", TargetItems:="row_CurrencyName2;row_CurrencyRate2", Criteria:="row_TransactionType in (2,3,4) OR IsEditable=False", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Partnerconnection-hide", TargetItems:="row_PCIGroup;row_PartnerType", Criteria:="row_TransactionType in (2,3) OR IsEditable=False", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide GLCassa-LiquidAssets", AppearanceItemType:="ViewItem", TargetItems:="LiquidAssets_Main", Criteria:="(IsNull(LiquidAssets_Main))=False", Enabled:=False, Context:="DetailView")>
<AppearanceAttribute("Hide DEV info in HUF", AppearanceItemType:="ViewItem", TargetItems:="TotalInAmountDEV;TotalOutAmountDEV;BallanceDEV;CloseDEV", Criteria:="CurrencyName.ShortName='HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide HUF info in DEV", AppearanceItemType:="ViewItem", TargetItems:="TotalInAmountHUF;TotalOutAmountHUF;BallanceHUF;CloseHUF", Criteria:="CurrencyName.ShortName!='HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Disable GLBank.row_AmountHUF when DEV != HUF", AppearanceItemType:="ViewItem", TargetItems:="row_AmountHUF", Criteria:="LiquidAssets_Main.CurrencyName.ShortName != 'HUF' and not (row_TransactionType in (5,6))", Enabled:=False, Context:="DetailView")>
<AppearanceAttribute("Hide row_Amount2 when CurrencyName2=CurrencyName", AppearanceItemType:="ViewItem", Criteria:="row_CurrencyName2.ShortName=LiquidAssets_Main.CurrencyName.ShortName", TargetItems:="row_CurrencyRate2;row_AmountDEV2", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide row_ info when IsEditable=False", AppearanceItemType:="ViewItem", Criteria:="IsEditable=False", TargetItems:="row_PartnerType;row_TransactionType;row_ChartOfAccounts;row_PCIGroup;row_AmountDEV2;row_CurrencyRate;row_CurrencyRate2;row_CurrencyName2", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide aImportSavedBank when CurrencyName2=CurrencyName", AppearanceItemType:="Action", Criteria:="LiquidAssets_Main.CurrencyName.ShortName<>'HUF'", TargetItems:="aImportSavedBank", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide aImportPCIGroupBank when row_PartnerType=-1", AppearanceItemType:="Action", Criteria:="row_PartnerType=-1", TargetItems:="aImportPCIGroupBank", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide aGetCurrencyRateBank", AppearanceItemType:="Action", TargetItems:="aGetCurrencyRateBank", Criteria:="CurrencyName.ShortName='HUF'", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<RuleCriteria("RuleCriteria GLAccounts-row_ChartOfAccounts", "aToTable_GLBank_Contexts", "row_ChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<DefaultProperty("DisplayName")>
<NavigationItem("FinancialTransactions")>
Partial Public Class GLBank
    Inherits GLHeader
    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
        If Session.IsNewObject(Me) Then
            GLDocumentType = eGLDocumentType.eGLBank
            ' Now carries the time of day; the balance queries compare only the date part, and the
            ' chart-of-accounts filter and lookup use only its year.
            DateExecution = Now
            row_PartnerType = ePartnerType.eNotSet
            row_TransactionType = eTransactionType.eNotSet
        End If
    End Sub

    ''' <summary>
    ''' Backing fields for the non-persistent entry properties below; their values live only in
    ''' memory and are not written with the document.
    ''' </summary>
    Private _PartnerType As ePartnerType
    Private _TransactionType As eTransactionType
    Private _ChartOfAccounts As ChartOfAccounts

    ''' <summary>
    ''' Required to differ from eNotSet only for transaction types 0 and 1; otherwise the appearance
    ''' rules hide it and row_TransactionType or row_PCIGroup fill it.
    ''' </summary>
    <VisibleInListView(False)>
    <RuleValueComparison("GLBank-row_PartnerType", "aToTable_GLBank_Contexts", ValueComparisonType.NotEquals, ePartnerType.eNotSet, TargetCriteria:="row_TransactionType in (0,1)")>
    <NonPersistent()>
    Public Overloads Property row_PartnerType As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("row_PartnerType", _PartnerType, value)
        End Set
    End Property

    ''' <summary>
    ''' Posted immediately so the appearance rules hide and show the partner, chart-of-accounts and
    ''' second-currency editors as soon as the type changes.
    ''' </summary>
    <ImmediatePostData(True)>
    <VisibleInListView(False)>
    <NonPersistent()>
    <RuleValueComparison("GLBank-row_TransactionType", "aToTable_GLBank_Contexts", ValueComparisonType.NotEquals, eTransactionType.eNotSet)>
    Public Overloads Property row_TransactionType As eTransactionType
        Get
            Return _TransactionType
        End Get
        Set(value As eTransactionType)
            SetPropertyValue(Of eTransactionType)("row_TransactionType", _TransactionType, value)
            ' The value is stored first so the Select below reads the new type through the getter.
            ' Derived fields change only outside load and save, and only once an account is
            ' chosen, because the first branch reads LiquidAssets_Main.CurrencyName.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If LiquidAssets_Main IsNot Nothing Then
                    Select Case Me.row_TransactionType
                        ' Non-partner types clear the partner type and reset the second currency
                        ' to the account's own currency; assigning row_CurrencyName2 also zeroes
                        ' row_AmountDEV2 and row_CurrencyRate2 through its setter.
                        Case eTransactionType.eNormalCredit, eTransactionType.eNormalDebit, eTransactionType.eNotSet, eTransactionType.eCorrectionDebitHUF, eTransactionType.eCorrectionCreditHUF
                            row_PartnerType = ePartnerType.eNotSet
                            row_CurrencyName2 = LiquidAssets_Main.CurrencyName
                        ' Partner types only set the partner type, which row_PCIGroup's lookup
                        ' filters on, and leave the second currency unchanged.
                        Case eTransactionType.ePartnerCredit
                            row_PartnerType = ePartnerType.eReceivables
                        Case eTransactionType.ePartnerDebit
                            row_PartnerType = ePartnerType.ePayabels
                    End Select

                End If

            End If

        End Set
    End Property

    ''' <summary>
    ''' The lookup offers only accounts of the year in DateExecution, and the class-level criteria
    ''' rule accepts only an account with no children. A value is required only for transaction
    ''' types 2, 3 and 4.
    ''' </summary>
    <DataSourceCriteria("AccountYear=GetYear('@This.DateExecution')")>
    <RuleRequiredField("GLBank-row_ChartOfAccounts", "aToTable_GLBank_Contexts", TargetCriteria:="row_TransactionType in (2,3,4)")>
    <VisibleInListView(False)>
    <NonPersistent()>
    Public Overloads Property row_ChartOfAccounts As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("row_ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property
    ''' <summary>
    ''' The lookup lists groups with the same CustomersFrom and partner type, BallanceState 0 and an
    ''' account currency, so row_PartnerType should be set before a group is chosen.
    ''' </summary>
    <ImmediatePostData(True)>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom' and PartnerType='@This.row_PartnerType' and BallanceState=0 and isnull(CurrencyName_Account)=False ")>
    <VisibleInListView(False)>
    <NonPersistent()>
    Public Overloads Property row_PCIGroup As PCIGroup
        Get
            Return _PCIGroup
        End Get
        Set(value As PCIGroup)
            SetPropertyValue(Of PCIGroup)("row_PCIGroup", _PCIGroup, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Clearing the group leaves the copied customer, connect info, amounts and second
                ' currency as they were.
                If value IsNot Nothing Then
                    Me.row_ConnectInfo = value.ConnectInfo
                    Me.row_Customer = value.Customers
                    ' Taking the partner type from the group keeps the lookup filter consistent
                    ' with the chosen group.
                    Me.row_PartnerType = value.PartnerType
                    ' A group with no account currency is handled like a HUF group. The amount is
                    ' prefilled only when the document currency matches the group's, and Math.Abs
                    ' drops the sign, so a balance of -1500 fills 1500. The second currency
                    ' becomes the group's currency, assigned after the amount, so its setter then
                    ' zeroes row_AmountDEV2 and row_CurrencyRate2 that an amount setter may have
                    ' filled.
                    If value.CurrencyName_Account Is Nothing Then
                        If Me.CurrencyName.ShortName = "HUF" Then
                            Me.row_AmountHUF = Math.Abs(value.BallanceHUF)
                            Me.row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                        Else
                            Me.row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                        End If
                    Else
                        If value.CurrencyName_Account.ShortName = "HUF" Then
                            If Me.CurrencyName.ShortName = "HUF" Then
                                Me.row_AmountHUF = Math.Abs(value.BallanceHUF)
                                Me.row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                            Else
                                Me.row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                            End If
                        Else
                            If Me.CurrencyName.ShortName = value.CurrencyName_Account.ShortName Then
                                ' Setting row_AmountDEV runs the overriding setter below, which
                                ' may recompute row_AmountHUF from row_CurrencyRate.
                                Me.row_AmountDEV = Math.Abs(value.BallanceDEV)
                                Me.row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", value.CurrencyName_Account.ShortName))
                            Else
                                Me.row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", value.CurrencyName_Account.ShortName))
                            End If
                        End If
                    End If

                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The lookup is limited by a fixed LiquidAssetsType and by matching the account's CustomerFrom
    ''' to the document's CustomersFrom; the account is required in both final contexts. The class
    ''' rule disables this editor in the detail view once a value is set.
    ''' </summary>
    <ImmediatePostData(True)>
    <DataSourceCriteria("LiquidAssetsType=1 and CustomerFrom='@This.CustomersFrom'")>
    <RuleRequiredField("GLBank-LiquidAssets_Cassa", "aFinal_GLBank_Context")>
    <RuleRequiredField("GLBank-LiquidAssets_Cassa2", "aFinalAndNew_GLBank_Context")>
    <VisibleInListView(False)>
    Public Overloads Property LiquidAssets_Main As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set
            SetPropertyValue(Of LiquidAssets)("LiquidAssets_Main", _LiquidAssets, Value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                ' The chosen account is copied to row_LiquidAssets and its currency becomes the
                ' document currency; each assignment to row_CurrencyName2 also zeroes
                ' row_AmountDEV2 and row_CurrencyRate2.
                Me.row_LiquidAssets = Value
                If Value IsNot Nothing Then Me.row_CurrencyName2 = Value.CurrencyName
                If Value IsNot Nothing Then
                    Me.CurrencyName = Value.CurrencyName
                    Me.row_CurrencyName2 = Me.CurrencyName
                    ' Opening balances are computed only when DateExecution is later than one year
                    ' before now; for older dates BallanceHUF and BallanceDEV keep their previous
                    ' values.
                    If DateExecution > Now.AddYears(-1) Then
                        Me.BallanceHUF = Me.GetBallanceHUF(Value, DateExecution)
                        Me.BallanceDEV = Me.GetBallanceDEV(Value, DateExecution)
                    End If
                End If
            End If

        End Set
    End Property
    ''' <summary>
    ''' Range-checked only when the account is not HUF and the transaction type is not 5 or 6; in
    ''' that case the detail view also disables row_AmountHUF, so the HUF amount comes from this
    ''' rate.
    ''' </summary>
    <NonPersistent()>
    <ImmediatePostData(True)>
    <VisibleInListView(False)>
    <RuleRange("GLBank-row_CurrencyRate", "aToTable_GLBank_Contexts", 0.01, 999999, TargetCriteria:="LiquidAssets_Main.CurrencyName.ShortName != 'HUF' and not (row_TransactionType in (5,6))")>
    Public Overloads Property row_CurrencyRate As Double
        Get
            Return _row_CurrencyRate
        End Get
        Set(value As Double)
            SetPropertyValue("row_CurrencyRate", _row_CurrencyRate, value)
            ' The derivations need the account currency, so nothing happens before
            ' LiquidAssets_Main is set; a missing second currency defaults to the account's.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso Me.LiquidAssets_Main IsNot Nothing Then
                If Me.row_CurrencyName2 Is Nothing Then
                    Me.row_CurrencyName2 = Me.LiquidAssets_Main.CurrencyName
                End If
                ' HUF account with a foreign second currency: row_AmountDEV2 = row_AmountHUF /
                ' rate rounded to 2 places, so 40000 at 385.5 gives 103.76; a zero rate is skipped
                ' to avoid dividing by zero.
                If Me.LiquidAssets_Main.CurrencyName.ShortName = "HUF" And Me.row_CurrencyName2.ShortName <> "HUF" Then
                    If Me.row_CurrencyRate <> 0 Then Me.row_AmountDEV2 = Math.Round(Me.row_AmountHUF / Me.row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                End If
                ' Foreign account with HUF second currency: the HUF amount uses the rate rounded
                ' to 2 places and the second amount equals it. The next branch covers foreign to
                ' foreign, where only row_AmountHUF is derived.
                If Me.LiquidAssets_Main.CurrencyName.ShortName <> "HUF" And Me.row_CurrencyName2.ShortName = "HUF" Then
                    Me.row_AmountHUF = Me.row_AmountDEV * Math.Round(Me.row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                    Me.row_AmountDEV2 = Me.row_AmountHUF
                End If
                If Me.LiquidAssets_Main.CurrencyName.ShortName <> "HUF" And Me.row_CurrencyName2.ShortName <> "HUF" Then
                    Me.row_AmountHUF = Me.row_AmountDEV * Math.Round(Me.row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Amount in the second currency; writing it derives row_CurrencyRate2 when the account and
    ''' second currencies are both non-HUF and differ.
    ''' </summary>
    <NonPersistent()>
    <ImmediatePostData(True)>
    <VisibleInListView(False)>
    Public Property row_AmountDEV2 As Double
        Get
            Return _row_AmountDEV2
        End Get
        Set(value As Double)
            SetPropertyValue("row_AmountDEV2", _row_AmountDEV2, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso Me.LiquidAssets_Main IsNot Nothing Then
                If Me.row_CurrencyName2 Is Nothing Then
                    Me.row_CurrencyName2 = Me.LiquidAssets_Main.CurrencyName
                End If
                If Me.LiquidAssets_Main.CurrencyName.ShortName <> "HUF" And Me.row_CurrencyName2.ShortName <> "HUF" And Me.LiquidAssets_Main.CurrencyName.ShortName <> Me.row_CurrencyName2.ShortName Then
                    ' Cross rate = second amount / account amount, rounded to 4 places: 92.34567
                    ' against 100 gives 0.9235; skipped when row_AmountDEV is 0.
                    If Me.row_AmountDEV <> 0 Then Me.row_CurrencyRate2 = Math.Round(Me.row_AmountDEV2 / Me.row_AmountDEV, 4, MidpointRounding.AwayFromZero)
                End If

            End If

        End Set
    End Property

    ''' <summary>
    ''' Cross rate between the account currency and the second currency; range-checked only when
    ''' both are non-HUF and differ, the same case in which row_AmountDEV2 derives it.
    ''' </summary>
    <NonPersistent()>
    <ImmediatePostData(True)>
    <VisibleInListView(False)>
    <RuleRange("GLBank.CurrencyName.ToTable", "aToTable_GLBank_Contexts", 0.01, 999999999999999999, TargetCriteria:="LiquidAssets_Main.CurrencyName.ShortName != row_CurrencyName2.ShortName and LiquidAssets_Main.CurrencyName.ShortName !='HUF' and row_CurrencyName2.ShortName !='HUF'")>
    Public Property row_CurrencyRate2 As Double
        Get
            Return _row_CurrencyRate2
        End Get
        Set(value As Double)
            SetPropertyValue("row_CurrencyRate2", _row_CurrencyRate2, value)
        End Set
    End Property

    <NonPersistent()>
    <ImmediatePostData(True)>
    <VisibleInListView(False)>
    Public Property row_CurrencyName2 As CurrencyName
        Get
            Return _row_CurrencyName2
        End Get
        Set(value As CurrencyName)

            SetPropertyValue("row_CurrencyName2", _row_CurrencyName2, value)
            ' Any change of the second currency outside load and save clears the cross rate and
            ' second amount, so they must be entered or derived after the currency is chosen.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.row_AmountDEV2 = 0
                Me.row_CurrencyRate2 = 0
            End If

        End Set
    End Property

    ''' <summary>
    ''' Document totals filled by RecalculateTotal from the GLRows; the detail view shows either the
    ''' HUF or the DEV set according to CurrencyName.
    ''' </summary>
    Private _TotalInAmountHUF As Double = 0
    Public Property TotalInAmountHUF As Double
        Get
            Return _TotalInAmountHUF
        End Get
        Set(value As Double)
            SetPropertyValue("TotalInAmountHUF", _TotalInAmountHUF, value)
        End Set
    End Property
    Private _TotalOutAmountHUF As Double = 0
    Public Property TotalOutAmountHUF As Double
        Get
            Return _TotalOutAmountHUF
        End Get
        Set(value As Double)
            SetPropertyValue("TotalOutAmountHUF", _TotalOutAmountHUF, value)
        End Set
    End Property
    Private _TotalInAmountDEV As Double = 0
    Public Property TotalInAmountDEV As Double
        Get
            Return _TotalInAmountDEV
        End Get
        Set(value As Double)
            SetPropertyValue("TotalInAmountDEV", _TotalInAmountDEV, value)
        End Set
    End Property
    Private _TotalOutAmountDEV As Double = 0
    Public Property TotalOutAmountDEV As Double
        Get
            Return _TotalOutAmountDEV
        End Get
        Set(value As Double)
            SetPropertyValue("TotalOutAmountDEV", _TotalOutAmountDEV, value)
        End Set
    End Property
    ''' <summary>
    ''' Backing field of LiquidAssets_Main.
    ''' </summary>
    Private _LiquidAssets As LiquidAssets

    ''' <summary>
    ''' Opening balance as of DateExecution, set from GetBallanceHUF when the account is chosen;
    ''' CloseHUF starts from it.
    ''' </summary>
    Private _BallanceHUF As Double
    Public Property BallanceHUF As Double
        Get
            Return _BallanceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property
    Private _BallanceDEV As Double
    Public Property BallanceDEV As Double
        Get
            Return _BallanceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property
    ''' <summary>
    ''' Backing field of row_PCIGroup.
    ''' </summary>
    Private _PCIGroup As PCIGroup
    Private _BankImportHeaderSum As BankImportHeaderSum
    Public Property BankImportHeaderSum As BankImportHeaderSum
        Get
            Return _BankImportHeaderSum
        End Get
        Set(value As BankImportHeaderSum)
            SetPropertyValue("BankImportHeaderSum", _BankImportHeaderSum, value)
        End Set
    End Property
    Private _GLHeader_RateDiff As GLHeader

    Public Property GLHeader_RateDiff As GLHeader
        Get
            Return _GLHeader_RateDiff
        End Get
        Set(value As GLHeader)
            SetPropertyValue("GLHeader_RateDiff", _GLHeader_RateDiff, value)
        End Set
    End Property

    ''' <summary>
    ''' Backing fields of the non-persistent rate, second-amount, cross-rate and second-currency
    ''' entry properties.
    ''' </summary>
    Private _row_CurrencyRate As Double
    Private _row_AmountDEV2 As Double = 0
    Private _row_CurrencyRate2 As Double = 0
    Private _row_CurrencyName2 As CurrencyName

    ''' <summary>
    ''' Totals are zeroed first so repeated calls do not accumulate; each row adds its HUF and DEV
    ''' in and out amounts, and Save is called at the end, so callers get the object saved as a side
    ''' effect. With no rows all four totals are 0.
    ''' </summary>
    Public Sub RecalculateTotal()
        Me.TotalInAmountHUF = 0
        Me.TotalOutAmountHUF = 0
        Me.TotalInAmountDEV = 0
        Me.TotalOutAmountDEV = 0
        For Each row As GLRows In Me.GLRows
            Me.TotalInAmountHUF += row.InAmountHUF
            Me.TotalOutAmountHUF += row.OutAmountHUF
            Me.TotalInAmountDEV += row.InAmountDEV
            Me.TotalOutAmountDEV += row.OutAmountDEV
        Next
        Me.Save()
    End Sub

    Public Function GetBallanceHUF(_LiquidAssets As LiquidAssets, _ToDate As Date) As Double
        ' Counts only finalized documents (IsEditable=False) of this account dated on or before
        ' _ToDate, whatever the time of day. With no matching documents
        ' the result is 0.
        Dim GLHeaderColl As New XPCollection(Of GLBank)(Session, CriteriaOperator.Parse("LiquidAssets_Main=? and GetDate(DateExecution)<=? and IsEditable=False", _LiquidAssets, _ToDate.Date))
        Dim ConnInfoHeader As GLBank
        Dim row As GLRows
        Dim InAmount As Double = 0
        Dim OutAmount As Double = 0
        ' Nested loops sum every row of every matching document; each call runs its own query, so
        ' GetBallanceDEV repeats the same fetch for the DEV columns.
        For Each ConnInfoHeader In GLHeaderColl
            For Each row In ConnInfoHeader.GLRows
                InAmount += row.InAmountHUF
                OutAmount += row.OutAmountHUF
            Next
        Next
        ' Net balance = in minus out: 5000 in and 1200 out gives 3800; a negative result means
        ' more went out than came in.
        Return InAmount - OutAmount
    End Function
    Public Function GetBallanceDEV(_LiquidAssets As LiquidAssets, _ToDate As Date) As Double
        ' Same sum and cutoff in the account currency.
        Dim GLHeaderColl As New XPCollection(Of GLBank)(Session, CriteriaOperator.Parse("LiquidAssets_Main=? and GetDate(DateExecution)<=? and IsEditable=False", _LiquidAssets, _ToDate.Date))
        Dim ConnInfoHeader As GLBank
        Dim row As GLRows
        Dim InAmount As Double = 0
        Dim OutAmount As Double = 0
        For Each ConnInfoHeader In GLHeaderColl
            For Each row In ConnInfoHeader.GLRows
                InAmount += row.InAmountDEV
                OutAmount += row.OutAmountDEV
            Next
        Next
        Return InAmount - OutAmount
    End Function
    ''' <summary>
    ''' Closing balance = opening + this document's totals: 1000 + 500 - 200 = 1300. It is computed
    ''' on every read, so it reflects the rows only after RecalculateTotal has run.
    ''' </summary>
    Public ReadOnly Property CloseHUF As Double
        Get
            Return (Me.BallanceHUF + Me.TotalInAmountHUF - Me.TotalOutAmountHUF)
        End Get
    End Property
    Public ReadOnly Property CloseDEV As Double
        Get
            Return (Me.BallanceDEV + Me.TotalInAmountDEV - Me.TotalOutAmountDEV)
        End Get
    End Property
    ''' <summary>
    ''' Serves as the default property, so the document is captioned with the account's ShortName,
    ''' or with nothing until an account is set.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            If Me.LiquidAssets_Main IsNot Nothing Then
                Return Me.LiquidAssets_Main.ShortName
            Else
                Return Nothing
            End If

        End Get
    End Property


    ''' <summary>
    ''' Must be positive only when the document currency is not HUF and the transaction type is not
    ''' 5 or 6.
    ''' </summary>
    <RuleValueComparison("GLBank-row_AmountDEV", "aToTable_GLBank_Contexts", ValueComparisonType.GreaterThan, 0, TargetCriteria:="CurrencyName.ShortName != 'HUF' and not (row_TransactionType in (5,6))")>
    Public Overrides Property row_AmountDEV As Double
        Get
            Return MyBase.row_AmountDEV
        End Get
        Set(value As Double)
            ' The base setter stores the value first, so the reads of row_AmountDEV below return
            ' the new amount.
            MyBase.row_AmountDEV = value
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso Me.LiquidAssets_Main IsNot Nothing Then
                If Me.row_CurrencyName2 Is Nothing Then
                    Me.row_CurrencyName2 = Me.LiquidAssets_Main.CurrencyName
                End If
                If Me.row_CurrencyRate > 0 Then
                    ' As in the row_CurrencyRate setter, the rate is rounded to 2 places: 100 at
                    ' 385.456 gives 38546.
                    Me.row_AmountHUF = value * Math.Round(Me.row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                End If
                ' For a foreign account the second amount follows the second currency: nothing
                ' changes when it is the account currency, it copies the HUF amount when it is
                ' HUF, otherwise it is the amount times row_CurrencyRate2 rounded to 2 places.
                If Me.LiquidAssets_Main.CurrencyName.ShortName <> "HUF" Then
                    If Me.LiquidAssets_Main.CurrencyName.ShortName = Me.row_CurrencyName2.ShortName Then
                    ElseIf Me.row_CurrencyName2.ShortName = "HUF" Then
                        Me.row_AmountDEV2 = Me.row_AmountHUF
                    Else
                        ' Writing row_AmountDEV2 re-enters its setter, which recomputes
                        ' row_CurrencyRate2 from the two amounts: 100 at 0.9235 gives 92, and the
                        ' rate is then stored as 0.92.
                        Me.row_AmountDEV2 = Me.row_AmountDEV * Math.Round(Me.row_CurrencyRate2, 2, MidpointRounding.AwayFromZero)
                    End If
                End If

            End If
        End Set
    End Property


    ''' <summary>
    ''' Overridden only to add immediate posting and a rule that requires a customer for transaction
    ''' types 0 and 1; storage is left to the base.
    ''' </summary>
    <ImmediatePostData(True)>
    <RuleRequiredField("GLBank-row_Customers", "aToTable_GLBank_Contexts", TargetCriteria:="row_TransactionType in (0,1)")>
    Public Overrides Property row_Customer As Customers
        Get
            Return MyBase.row_Customer
        End Get
        Set(value As Customers)
            MyBase.row_Customer = value
        End Set
    End Property
    Public Overrides Property row_Controlling As Controlling
        Get
            Return MyBase.row_Controlling
        End Get
        Set(value As Controlling)
            MyBase.row_Controlling = value
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                ' The chart of accounts is taken from the controlling for the year of
                ' DateExecution, matching the year filter on row_ChartOfAccounts; a controlling
                ' without a chart leaves row_ChartOfAccounts unchanged.
                If value IsNot Nothing AndAlso value.ChartOfAccounts IsNot Nothing Then
                    Me.row_ChartOfAccounts = value.GetChartOfAccounts(Me.DateExecution.Year, False)
                End If
            End If
        End Set
    End Property

End Class
