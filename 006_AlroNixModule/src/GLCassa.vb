' Defines a cash-register document on top of GLHeader. The user picks a LiquidAssets_Cassa, then
' fills non-persistent row_ entry fields whose setters convert amounts between HUF, the cassa's
' currency and a second currency. Class attributes show, hide or disable those fields by cash
' type, editability and currencies. Choosing the cassa copies its currency and loads its balances
' through GetBallanceHUF and GetBallanceDEV. Once rows exist, RecalculateTotal fills the
' persistent totals that CreateRoundingRow then reads, while the CheckIsNegative functions and the
' monthly partner check compare the document with other stored documents.
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB

''' <summary>
''' The appearance rules drive the entry form. When IsEditable is False, every row_ entry field is
''' hidden. With row_CashType 0 the partner-group field shows and the account fields hide; with 1 it
''' is the other way round; with 2 the foreign amounts, rates and VAT hide. The second rate and
''' amount hide when the second currency equals the cassa currency. row_AmountHUF is disabled for a
''' non-HUF cassa unless the cash type is 2, and the cassa field locks once chosen. The RuleCriteria
''' accepts only a row_ChartOfAccounts with no children.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("FinancialTransactions")>
<Appearance("Hide row_ info when IsEditable=False", AppearanceItemType:="ViewItem", TargetItems:="row_CashType; row_Customer;row_PartnerType;row_PCIGroup;row_ConnectInfo; row_ChartOfAccounts; row_AmountHUF;row_AmountDEV;row_VAT;row_Controlling;row_CostHolder;row_JobNumberObjects;row_UniqueObjects;row_CostPlace;row_CurrencyName2;row_CurrencyRate;row_CurrencyRate2;row_AmountDEV2;row_NoteRows", Visibility:=ViewItemVisibility.Hide, Criteria:="IsEditable=False")>
<Appearance("Hide Cassa row_Amount2 when CurrencyName2=CurrencyName", AppearanceItemType:="ViewItem", TargetItems:="row_CurrencyRate2;row_AmountDEV2", Criteria:="row_CurrencyName2.ShortName=LiquidAssets_Cassa.CurrencyName.ShortName", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide Cassa row_Amount2 when PartnerType is not set", AppearanceItemType:="ViewItem", TargetItems:="row_CurrencyName2;row_CurrencyRate2;row_AmountDEV2", Criteria:="row_CashType=1", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide row_CurrencyRate  in GLCassa", AppearanceItemType:="ViewItem", TargetItems:="row_CurrencyRate", Criteria:="LiquidAssets_Cassa.CurrencyName.ShortName = 'HUF' and row_CurrencyName2.ShortName='HUF' and IsEditable=True", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide DateExecution in GLCassa", AppearanceItemType:="ViewItem", TargetItems:="DateExecution", Context:="DetailView", Criteria:="DocumentNumber !=''", Enabled:=False)>
<Appearance("Partnerconnection-hide-Cassa", AppearanceItemType:="ViewItem", TargetItems:="row_PCIGroup", Criteria:="row_CashType=1 OR IsEditable=False", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Partner-hide-Cassa", AppearanceItemType:="ViewItem", TargetItems:="row_ChartOfAccounts;row_VAT;row_Controlling;row_CostHolder;row_JobNumberObjects;row_UniqueObjects;row_CostPlace", Criteria:="row_CashType=0 OR IsEditable=False", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide LiquidAssets when LiquidAssets is selected", AppearanceItemType:="ViewItem", TargetItems:="LiquidAssets_Cassa", Context:="DetailView", Criteria:="IsNull(LiquidAssets_Cassa)=False OR IsEditable=False", Enabled:=False)>
<Appearance("Hide row_CurrencyRate2  in GLCassa", AppearanceItemType:="ViewItem", TargetItems:="row_CurrencyRate2", Criteria:="LiquidAssets_Cassa.CurrencyName.ShortName =  row_CurrencyName2.ShortName", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide row_CurrencyRate2  in GLCassa and HUF", AppearanceItemType:="ViewItem", TargetItems:="row_CurrencyRate2", Criteria:="LiquidAssets_Cassa.CurrencyName.ShortName ='HUF' or row_CurrencyName2.ShortName='HUF' and IsEditable=True", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Disable CashMoveType", AppearanceItemType:="ViewItem", TargetItems:="CashMoveType", Context:="DetailView", Criteria:="CashMoveType!=2", Enabled:=False)>
<Appearance("Disable AmountHUF when CurrencyName<>HUF", AppearanceItemType:="ViewItem", TargetItems:="row_AmountHUF", Context:="DetailView", Criteria:="CurrencyName.ShortName<>'HUF' and row_CashType !=2", Enabled:=False)>
<Appearance("Disable GLCassa.row_AmountHUF when DEV != HUF", AppearanceItemType:="ViewItem", TargetItems:="row_AmountHUF", Context:="DetailView", Criteria:="LiquidAssets_Cassa.CurrencyName.ShortName != 'HUF' and row_CashType !=2", Enabled:=False)>
<RuleCriteria("RuleCriteria GLCassa-row_ChartOfAccounts", "aToTable_GLCassa_Contexts", "row_ChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<Appearance("Hide aGetCurrencyRateCassa", AppearanceItemType:="Action", TargetItems:="aGetCurrencyRateBank", Visibility:=ViewItemVisibility.Hide, Criteria:="LiquidAssets_Cassa.CurrencyName.ShortName='HUF'")>
<Appearance("Hide properties if Correction", AppearanceItemType:="ViewItem", TargetItems:="row_AmountDEV;row_CurrencyRate2;row_CurrencyRate;row_CurrencyName2;row_AmountDEV2;row_VAT", Criteria:="row_CashType in (2)", Visibility:=ViewItemVisibility.Hide)>
Public Class GLCassa
    Inherits GLHeader
#Region "Base"
    Sub New(ByVal session As DevExpress.Xpo.Session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        MyBase.New(session)
        ' Place your initialization code here (after the Constructor call).
    End Sub

    ''' <summary>
    ''' Defaults are applied only to a new object. A document loaded from storage keeps its stored
    ''' values, and its non-persistent row_ fields start from their field initialisers.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.

        If Session.IsNewObject(Me) Then
            GLDocumentType = eGLDocumentType.eGLCassa
            ' The chart-of-accounts filter, the rounding accounts and the monthly partner check
            ' all read the year or month of this DateExecution.
            DateExecution = GeneralFunction.GetSQLTime(Session)
            ' An empty DocumentNumber keeps the new document out of GetBallanceHUF and
            ' GetBallanceDEV, which require DocumentNumber<>''. The DateExecution appearance rule
            ' also leaves the date editable only while the number is empty.
            DocumentNumber = ""
            ' With IsEditable False, the appearance rules hide all row_ entry fields and disable
            ' LiquidAssets_Cassa in the detail view.
            IsEditable = False
            IsStorno = False
            DocumentNumber = ""
            ' Assigning through the property runs the row_CashType setter, which resets
            ' row_PartnerType to eNotSet unless the session is loading or saving objects.
            row_CashType = eCashType.eNormal
        End If
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Starts as eNotSet. The three validation rules below reject eNotSet in the final,
    ''' final-and-new and to-table contexts, so a move type must be chosen before any of those
    ''' actions. The class appearance rule disables the editor unless the value is 2.
    ''' </summary>
    Private _CashMoveType As eCashMoveType = eCashMoveType.eNotSet
    <RuleValueComparison("RuleValue-CashMoveType", "aFinal_GLCassa_Context", ValueComparisonType.NotEquals, eCashMoveType.eNotSet)>
    <RuleValueComparison("RuleValue-CashMoveType2", "aFinalAndNew_GLCassa_Context", ValueComparisonType.NotEquals, eCashMoveType.eNotSet)>
    <RuleValueComparison("RuleValue-CashMoveType3", "aToTable_GLCassa_Contexts", ValueComparisonType.NotEquals, eCashMoveType.eNotSet)>
    Public Property CashMoveType() As eCashMoveType
        Get
            Return _CashMoveType
        End Get
        Set(ByVal value As eCashMoveType)
            SetPropertyValue(NameOf(CashMoveType), _CashMoveType, value)
        End Set
    End Property

    ''' <summary>
    ''' Non-persistent selector for how the row_ entry is treated. ImmediatePostData makes the form
    ''' re-evaluate the appearance rules as soon as it changes. The value lives only in memory, so a
    ''' reloaded document starts again from the field default.
    ''' </summary>
    Private _CashType As eCashType
    <Size(-1), NonPersistent, ImmediatePostData(True), VisibleInListView(False)>
    Public Property row_CashType() As eCashType
        Get
            Return _CashType
        End Get

        Set(ByVal value As eCashType)
            SetPropertyValue(NameOf(row_CashType), _CashType, value)
            ' The cascade runs only for edits, not while XPO loads or saves objects. VB And
            ' evaluates both operands here.
            If Not Session.IsObjectsLoading And
               Not Session.IsObjectsSaving Then
                ' For eNormal and eCorrectionHUF, the second currency is realigned to the cassa
                ' currency, which hides the second rate and amount through the appearance rules.
                ' The partner type is also reset to eNotSet. Other cash types keep both values.
                If value = eCashType.eNormal Or value = eCashType.eCorrectionHUF Then
                    If LiquidAssets_Cassa IsNot Nothing Then
                        row_CurrencyName2 = LiquidAssets_Cassa.CurrencyName
                    End If
                    row_PartnerType = ePartnerType.eNotSet
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Non-persistent account for the row_ entry, offered only from the account year of
    ''' DateExecution. It is required only when row_CashType is 1, and the row_Controlling setter
    ''' fills it from the chosen controlling item.
    ''' </summary>
    Private _ChartOfAccounts As ChartOfAccounts
    <RuleRequiredField("GLCassa-row_ChartOfAccounts", "aToTable_GLCassa_Contexts", TargetCriteria:="row_CashType=1")>
    <NonPersistent, DataSourceCriteria("AccountYear=GetYear('@This.DateExecution')"), VisibleInListView(False)>
    Public Property row_ChartOfAccounts() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get

        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue(NameOf(row_ChartOfAccounts), _ChartOfAccounts, value)
        End Set
    End Property
    '____________________________________________________________________________
    '________partner-partnerconnection-amount________________________
    Private _PCIGroup As PCIGroup
    ''' <summary>
    ''' Non-persistent partner-connection group. A group is offered only if it has the same
    ''' CustomersFrom and row_PartnerType as the document, BallanceState 0, and an account currency.
    ''' ImmediatePostData lets the setter refresh the dependent fields at once.
    ''' </summary>
    <NonPersistent, DataSourceCriteria("CustomersFrom='@This.CustomersFrom' and PartnerType='@This.row_PartnerType'  and BallanceState=0 and isnull(CurrencyName_Account)=False "), ImmediatePostData(True), VisibleInListView(False)>
    Public Property row_PCIGroup() As PCIGroup
        Get
            Return _PCIGroup
        End Get
        Set(ByVal value As PCIGroup)
            SetPropertyValue(NameOf(row_PCIGroup), _PCIGroup, value)
            If Not Session.IsObjectsSaving And
            Not Session.IsObjectsLoading Then
                ' Copies the group's connection, customer and partner type into the entry. The
                ' amount is preset from the group's balance only when the group's account currency
                ' equals the document currency; otherwise only the second currency is set.
                If value IsNot Nothing Then
                    row_ConnectInfo = value.ConnectInfo
                    row_Customer = value.Customers
                    row_PartnerType = value.PartnerType
                    If value.CurrencyName_Account IsNot Nothing Then
                        If value.CurrencyName_Account.ShortName = "HUF" Then
                            If Me.CurrencyName.ShortName = "HUF" Then
                                ' The absolute value drops the sign, so a group balance of -25000
                                ' and one of 25000 both prefill 25000.
                                row_AmountHUF = Math.Abs(value.BallanceHUF)
                                ' The second currency is looked up again by ShortName in this
                                ' session. FindObject gives Nothing when no such CurrencyName
                                ' exists.
                                row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                            Else
                                row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                            End If
                        Else
                            If Me.CurrencyName.ShortName = value.CurrencyName_Account.ShortName Then
                                ' Setting row_AmountDEV runs the override further down. That
                                ' override also recomputes row_AmountHUF when a positive rate is
                                ' present.
                                row_AmountDEV = Math.Abs(value.BallanceDEV)
                                row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", value.CurrencyName_Account.ShortName))
                            Else
                                row_CurrencyName2 = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", value.CurrencyName_Account.ShortName))
                            End If
                        End If
                    End If
                End If
            End If
        End Set
    End Property
    '_______partner-partnerconnection-amount_________________________
    '____________________________________________________________________________
    Private _PartnerType As ePartnerType
    ''' <summary>
    ''' Must be set when row_CashType is 0 in the to-table context. The row_PCIGroup list is
    ''' filtered by this value, and choosing a group overwrites it.
    ''' </summary>
    <NonPersistent, VisibleInListView(False), RuleValueComparison("GLCassa-row_PartnerType", "aToTable_GLCassa_Contexts", ValueComparisonType.NotEquals, ePartnerType.eNotSet, TargetCriteria:="row_CashType in (0)")>
    Public Property row_PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue("row_PartnerType", _PartnerType, value)
        End Set
    End Property
    'START________________________________________________________________________
    '______KÉSZPÉNZ___________________________________________________
    'START________________________________________________________________________
    Private _LiquidAssets As LiquidAssets
    ''' <summary>
    ''' The cash register the document belongs to. Only LiquidAssets of type 0, 2 or 4 with the same
    ''' CustomerFrom are offered, and the field is required in the final and final-and-new contexts.
    ''' </summary>
    <DataSourceCriteria("LiquidAssetsType in (0,2,4) AND CustomerFrom='@This.CustomersFrom'"), RuleRequiredField("GLCassa-LiquidAssets_Cassa", "aFinal_GLCassa_Context"), VisibleInListView(False), RuleRequiredField("GLCassa-LiquidAssets_Cassa2", "aFinalAndNew_GLCassa_Context"), ImmediatePostData()>
    Public Property LiquidAssets_Cassa() As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue(NameOf(LiquidAssets_Cassa), _LiquidAssets, value)
            ' On an edit, the balances are loaded up to the end of today. The cassa currency
            ' becomes both the document currency and the default second currency, which the
            ' conversion setters compare by ShortName.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                BallanceHUF = GetBallanceHUF(value, Now)
                BallanceDEV = GetBallanceDEV(value, Now)
                CurrencyName = value.CurrencyName
                row_CurrencyName2 = value.CurrencyName

            End If

        End Set
    End Property

    Private _row_CurrencyRate As Double
    ''' <summary>
    ''' HUF rate used by the conversions below. Validation requires 1.1 to 999999 for a non-HUF
    ''' cassa outside cash type 2. The setter converts in the direction given by the cassa currency
    ''' and the second currency.
    ''' </summary>
    <NonPersistent, VisibleInListView(False), ImmediatePostData(True), RuleRange("GLCassa-row_CurrencyRate", "aToTable_GLCassa_Contexts", 1.1, 999999, TargetCriteria:="LiquidAssets_Cassa.CurrencyName.ShortName != 'HUF' and row_CashType !=2")>
    Property row_CurrencyRate() As Double
        Get
            Return _row_CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(NameOf(row_CurrencyRate), _row_CurrencyRate, value)
            '_______________________HUfToDEV_____________________________________________________________________
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso LiquidAssets_Cassa IsNot Nothing Then
                ' Defaults the second currency so the ShortName comparisons below have a currency
                ' to read.
                If row_CurrencyName2 Is Nothing Then
                    row_CurrencyName2 = LiquidAssets_Cassa.CurrencyName
                End If

                ' HUF cassa with a foreign second currency: the second amount is HUF divided by
                ' the rate, rounded to 2 decimals. For example, 40000 / 400 = 100.00. A zero rate
                ' leaves the second amount untouched.
                If LiquidAssets_Cassa.CurrencyName.ShortName = "HUF" And row_CurrencyName2.ShortName <> "HUF" Then
                    If row_CurrencyRate <> 0 Then
                        row_AmountDEV2 = Math.Round(row_AmountHUF / row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
                '______________________DEVToHUF______________________________________________________________________

                If LiquidAssets_Cassa.CurrencyName.ShortName <> "HUF" And row_CurrencyName2.ShortName = "HUF" Then
                    ' Foreign cassa with HUF as the second currency: the rate is rounded to 2
                    ' decimals before multiplying. For example, 100 at 395.456 gives 100 * 395.46
                    ' = 39546, and that HUF figure also becomes the second amount. The
                    ' row_AmountHUF override reacts only for a HUF cassa, so this assignment does
                    ' not cascade further.
                    row_AmountHUF = row_AmountDEV * Math.Round(row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                    row_AmountDEV2 = row_AmountHUF
                End If
                '________________________________________________________________________________________________________________
                '_____________________DEVToDEV_____________________________________________________________________________________
                If LiquidAssets_Cassa.CurrencyName.ShortName <> "HUF" And row_CurrencyName2.ShortName <> "HUF" Then
                    ' Both currencies foreign: only the HUF equivalent is refreshed here. The
                    ' second amount is driven by the row_AmountDEV setter through
                    ' row_CurrencyRate2.
                    row_AmountHUF = row_AmountDEV * Math.Round(row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                End If
                '_____________________DEVToDEV_____________________________________________________________________________________

            End If
        End Set
    End Property

    ''' <summary>
    ''' Amount in the second currency. The setter derives row_CurrencyRate2 from the ratio to
    ''' row_AmountDEV, but only when both currencies are foreign and differ.
    ''' </summary>
    Private _row_AmountDEV2 As Double = 0
    <NonPersistent, ImmediatePostData(True), VisibleInListView(False)>
    Public Property row_AmountDEV2() As Double
        Get
            Return _row_AmountDEV2
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(NameOf(row_AmountDEV2), _row_AmountDEV2, value)

            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso LiquidAssets_Cassa IsNot Nothing Then
                If row_CurrencyName2 Is Nothing Then
                    row_CurrencyName2 = LiquidAssets_Cassa.CurrencyName
                End If

                If LiquidAssets_Cassa.CurrencyName.ShortName <> "HUF" And row_CurrencyName2.ShortName <> "HUF" And LiquidAssets_Cassa.CurrencyName.ShortName <> row_CurrencyName2.ShortName Then
                    If row_AmountDEV <> 0 Then
                        ' The rate is rounded to 4 decimals; for example, 110 / 100 = 1.1. A zero
                        ' row_AmountDEV leaves the previous rate in place.
                        row_CurrencyRate2 = Math.Round(row_AmountDEV2 / row_AmountDEV, 4, MidpointRounding.AwayFromZero)

                    End If
                End If
            End If
        End Set
    End Property

    Private _row_CurrencyRate2 As Double = 0
    ''' <summary>
    ''' Cross rate from the foreign cassa currency to a different foreign second currency. It is
    ''' validated to 0.01 to 999999 only in that case and outside cash type 2. The row_AmountDEV
    ''' setter rounds it to 2 decimals before use, while row_AmountDEV2 stores it with 4.
    ''' </summary>
    <NonPersistent, ImmediatePostData(True), VisibleInListView(False), RuleRange("GLCassa.CurrencyName.ToTable", "aToTable_GLCassa_Contexts", 0.01, 999999, TargetCriteria:="LiquidAssets_Cassa.CurrencyName.ShortName != row_CurrencyName2.ShortName and LiquidAssets_Cassa.CurrencyName.ShortName !='HUF' and row_CurrencyName2.ShortName !='HUF' and row_CashType !=2")>
    Property row_CurrencyRate2() As Double
        Get
            Return _row_CurrencyRate2
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(NameOf(row_CurrencyRate2), _row_CurrencyRate2, Value)
        End Set
    End Property

    ''' <summary>
    ''' Currency of row_AmountDEV2. Several setters reset it to the cassa currency when it is empty,
    ''' and the appearance rules hide the second rate and amount when it matches the cassa currency.
    ''' </summary>
    Private _row_CurrencyName2 As CurrencyName
    <NonPersistent, ImmediatePostData(True), VisibleInListView(False)>
    Property row_CurrencyName2() As CurrencyName
        Get
            Return _row_CurrencyName2
        End Get
        Set(ByVal Value As CurrencyName)
            SetPropertyValue(NameOf(row_CurrencyName2), _row_CurrencyName2, Value)
        End Set
    End Property

#End Region

#Region "Summ Cassa funkcios__________________________________________________"
    ''' <summary>
    ''' Persistent per-document totals of the rows' HUF and foreign In and Out amounts.
    ''' RecalculateTotal rebuilds all four, and CreateRoundingRow reads the HUF ones to size its
    ''' adjustment.
    ''' </summary>
    Private _TotalInAmountHUF As Double = 0
    Public Property TotalInAmountHUF() As Double
        Get
            Return (_TotalInAmountHUF)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(NameOf(TotalInAmountHUF), _TotalInAmountHUF, Value)
        End Set
    End Property

    Private _TotalOutAmountHUF As Double = 0
    Public Property TotalOutAmountHUF() As Double
        Get
            Return (_TotalOutAmountHUF)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(NameOf(TotalOutAmountHUF), _TotalOutAmountHUF, Value)
        End Set
    End Property

    Private _TotalInAmountDEV As Double = 0
    Public Property TotalInAmountDEV() As Double
        Get
            Return (_TotalInAmountDEV)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(NameOf(TotalInAmountDEV), _TotalInAmountDEV, Value)
        End Set
    End Property

    Private _TotalOutAmountDEV As Double = 0
    Public Property TotalOutAmountDEV() As Double
        Get
            Return (_TotalOutAmountDEV)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(NameOf(TotalOutAmountDEV), _TotalOutAmountDEV, Value)
        End Set
    End Property

    ''' <summary>
    ''' In-memory balance of the chosen cassa, set from GetBallanceHUF when LiquidAssets_Cassa
    ''' changes. No other code here updates it.
    ''' </summary>
    Private _BallanceHUF As Double
    <NonPersistent>
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(NameOf(BallanceHUF), _BallanceHUF, Value)
        End Set
    End Property

    ''' <summary>
    ''' Foreign-currency counterpart of BallanceHUF, filled from GetBallanceDEV by the same setter.
    ''' </summary>
    Private _BallanceDEV As Double
    <NonPersistent>
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(NameOf(BallanceDEV), _BallanceDEV, Value)
        End Set
    End Property

    Private _GLHeader_RateDiff As GLHeader
    Public Property GLHeader_RateDiff() As GLHeader
        Get
            Return _GLHeader_RateDiff
        End Get
        Set(ByVal value As GLHeader)
            SetPropertyValue(NameOf(GLHeader_RateDiff), _GLHeader_RateDiff, value)
        End Set
    End Property

    Private _GLClosingTime As GLClosingTime
    ''' <summary>
    ''' Hidden from the UI. When set, Image1 shows the lock icon ahead of the storno or edit icon.
    ''' </summary>
    <Browsable(False)>
    Public Property GLClosingTime() As GLClosingTime
        Get
            Return _GLClosingTime
        End Get
        Set(ByVal value As GLClosingTime)
            SetPropertyValue("GLClosingTime", _GLClosingTime, value)
        End Set
    End Property

#End Region

#Region "Functons"
    'START________________________________________________________________________
    '______RecalculateTotal—___________________________________________________
    'START________________________________________________________________________
    Public Sub RecalculateTotal(ByVal _GLCassa As GLCassa, ByVal _ocur As XPObjectSpace, ByVal _WidthCommit As Boolean)
        ' Works on the passed document rather than on Me. Every total restarts from zero, so
        ' repeated calls do not accumulate.
        _GLCassa.TotalInAmountHUF = 0
        _GLCassa.TotalOutAmountHUF = 0
        _GLCassa.TotalInAmountDEV = 0
        _GLCassa.TotalOutAmountDEV = 0
        ' Sums every row attached to the document, including any rounding rows already added.
        For Each _glrows As GLRows In _GLCassa.GLRows
            _GLCassa.TotalInAmountHUF += _glrows.InAmountHUF
            _GLCassa.TotalOutAmountHUF += _glrows.OutAmountHUF

            _GLCassa.TotalInAmountDEV += _glrows.InAmountDEV
            _GLCassa.TotalOutAmountDEV += _glrows.OutAmountDEV

        Next

        ' The amount written as text is the incoming total when either incoming total is positive,
        ' otherwise the outgoing one. It is in HUF for a HUF document and in the foreign currency
        ' otherwise. For example, In 0 and Out HUF 12000 on a HUF document gives the text for
        ' 12000.
        If _GLCassa.TotalInAmountDEV > 0 Or _GLCassa.TotalInAmountHUF > 0 Then
            If _GLCassa.CurrencyName.ShortName = "HUF" Then
                _GLCassa.HUNumberToText = GeneralFunction.GetHUNumberToText(_GLCassa.TotalInAmountHUF)
            Else
                _GLCassa.HUNumberToText = GeneralFunction.GetHUNumberToText(_GLCassa.TotalInAmountDEV)
            End If
        Else
            If _GLCassa.CurrencyName.ShortName = "HUF" Then
                _GLCassa.HUNumberToText = GeneralFunction.GetHUNumberToText(_GLCassa.TotalOutAmountHUF)
            Else
                _GLCassa.HUNumberToText = GeneralFunction.GetHUNumberToText(_GLCassa.TotalOutAmountDEV)
            End If
        End If


        ' Commits the whole object space only when asked, so a caller that makes further changes
        ' can pass False and commit later.
        If _WidthCommit = True Then
            _ocur.CommitChanges()
        End If
    End Sub
    'STOP_________________________________________________________________________
    '______RecalculateTotal—___________________________________________________
    'STOP_________________________________________________________________________

    Public Sub CreateRoundingRow(ByVal _GLCassa As GLCassa, ByVal _ocur As XPObjectSpace)
        '_______________________________________________________________________
        '--kerekites------------------------------------------------------------
        Dim _GLHeader As GLHeader = _GLCassa
        Dim _ChartOfAccounts As ChartOfAccounts
        Dim _ChartOfAccounts_Overhang As ChartOfAccounts
        Dim _GLRows As GLRows
        Dim _rest As Double = 0
        Dim _rest2 As Double = 0
        ' The totals must already be current, so RecalculateTotal has to run first. Exit For ends
        ' the loop after its first pass, so only the first row is examined, and a rounding row is
        ' made only if that row's LiquidAssets has IsRounding set.
        If _GLCassa IsNot Nothing Then
            For Each _GLRows In _GLCassa.GLRows
                If _GLRows.LiquidAssets.IsRounding = True Then
                    Dim _GLRows_Overhang As GLRows
                    ' A new GUID is created for each pass and handed to AddGLRows along with the
                    ' rounding row.
                    Dim _GUID = Guid.NewGuid
                    ' When the incoming HUF total is positive, that total is rounded to a multiple
                    ' of 5; otherwise the outgoing HUF total is.
                    If _GLCassa.TotalInAmountHUF > 0 Then
                        ' Mod on a Double keeps fractions. A total of 1237 gives 2 and is rounded
                        ' down by 2; 1238 gives 3 and is rounded up by 2. A remainder of 0, or a
                        ' fractional one such as 2.5, matches no Case and adds no row.
                        _rest = _GLCassa.TotalInAmountHUF Mod 5
                        Select Case _rest
                            Case 1, 2
                                _ChartOfAccounts_Overhang = _GLRows.LiquidAssets.GetChartOfAccounts(_GLCassa.DateExecution.Year, eAccountingTransactionType.eTo)
                                _ChartOfAccounts = _GLRows.LiquidAssets.GetChartOfAccounts(_GLCassa.DateExecution.Year, eAccountingTransactionType.eFrome)

                                _GLRows_Overhang = _ocur.CreateObject(Of GLRows)()
                                ' Remainders 1 or 2 are taken off. The row carries a negative In
                                ' amount equal to the remainder and the same positive credit
                                ' amount, for example -2 and 2 for a total of 1237.
                                _GLRows_Overhang.InAmountHUF = _rest * (-1)
                                _GLRows_Overhang.CreditAmountHUF = _rest

                                _GLRows_Overhang.AddGLRows(_GLHeader, _ChartOfAccounts, _ChartOfAccounts_Overhang, 0, _rest, _GLRows.LiquidAssets, Nothing, _GLCassa.DateExecution, Nothing, "Kerekítési különbözet", Nothing, Nothing, Nothing, Nothing, Nothing, "", eGLRowsTypeVAT.eRoundingRow, _GUID, eTransactionType.eNormalDebit, eCashType.eNormal, ePartnerType.eNotSet)
                                ' Each rounding row is committed through the object space as soon
                                ' as it is built.
                                _ocur.CommitChanges()
                            Case 3, 4
                                _ChartOfAccounts_Overhang = _GLRows.LiquidAssets.GetChartOfAccounts(_GLCassa.DateExecution.Year, eAccountingTransactionType.eFromeOverhangReceived)
                                _ChartOfAccounts = _GLRows.LiquidAssets.GetChartOfAccounts(_GLCassa.DateExecution.Year, eAccountingTransactionType.eTo)
                                _GLRows_Overhang = _ocur.CreateObject(Of GLRows)()
                                ' Remainders 3 or 4 are topped up by 5 minus the remainder. For
                                ' example, 1238 gets +2 as both the In amount and the debit
                                ' amount.
                                _GLRows_Overhang.InAmountHUF = 5 - _rest
                                _GLRows_Overhang.DebitAmountHUF = 5 - _rest
                                _GLRows_Overhang.AddGLRows(_GLHeader, _ChartOfAccounts, _ChartOfAccounts_Overhang, 0, 5 - _rest, _GLRows.LiquidAssets, Nothing, _GLCassa.DateExecution, Nothing, "Kerekítési különbözet", Nothing, Nothing, Nothing, Nothing, Nothing, "", eGLRowsTypeVAT.eRoundingRow, _GUID, eTransactionType.eNormalDebit, eCashType.eNormal, ePartnerType.eNotSet)
                                _ocur.CommitChanges()
                        End Select
                    Else
                        ' The outgoing side mirrors this. A remainder of 1 or 2 gives a negative
                        ' Out amount with a matching debit; 3 or 4 gives 5 minus the remainder as
                        ' Out with a matching credit. These rows are passed eNormalCredit instead
                        ' of eNormalDebit.
                        _rest2 = _GLCassa.TotalOutAmountHUF Mod 5
                        Select Case _rest2
                            Case 1, 2
                                _ChartOfAccounts_Overhang = _GLRows.LiquidAssets.GetChartOfAccounts(_GLCassa.DateExecution.Year, eAccountingTransactionType.eFromeOverhangReceived)
                                _ChartOfAccounts = _GLRows.LiquidAssets.GetChartOfAccounts(_GLCassa.DateExecution.Year, eAccountingTransactionType.eTo)

                                _GLRows_Overhang = _ocur.CreateObject(Of GLRows)()
                                _GLRows_Overhang.OutAmountHUF = _rest2 * (-1)
                                _GLRows_Overhang.DebitAmountHUF = _rest2

                                _GLRows_Overhang.AddGLRows(_GLHeader, _ChartOfAccounts, _ChartOfAccounts_Overhang, 0, _rest2, _GLRows.LiquidAssets, Nothing, _GLCassa.DateExecution, Nothing, "Kerekítési különbözet", Nothing, Nothing, Nothing, Nothing, Nothing, "", eGLRowsTypeVAT.eRoundingRow, _GUID, eTransactionType.eNormalCredit, eCashType.eNormal, ePartnerType.eNotSet)
                                _ocur.CommitChanges()
                            Case 3, 4
                                _ChartOfAccounts_Overhang = _GLRows.LiquidAssets.GetChartOfAccounts(_GLCassa.DateExecution.Year, eAccountingTransactionType.eTo)
                                _ChartOfAccounts = _GLRows.LiquidAssets.GetChartOfAccounts(_GLCassa.DateExecution.Year, eAccountingTransactionType.eFrome)
                                _GLRows_Overhang = _ocur.CreateObject(Of GLRows)()
                                _GLRows_Overhang.OutAmountHUF = 5 - _rest2
                                _GLRows_Overhang.CreditAmountHUF = 5 - _rest2

                                _GLRows_Overhang.AddGLRows(_GLHeader, _ChartOfAccounts, _ChartOfAccounts_Overhang, 0, 5 - _rest2, _GLRows.LiquidAssets, Nothing, _GLCassa.DateExecution, Nothing, "Kerekítési különbözet", Nothing, Nothing, Nothing, Nothing, Nothing, "", eGLRowsTypeVAT.eRoundingRow, _GUID, eTransactionType.eNormalCredit, eCashType.eNormal, ePartnerType.eNotSet)
                                _ocur.CommitChanges()
                        End Select
                    End If

                End If
                Exit For
            Next
        End If
    End Sub
    Public Function GetBallanceHUF(ByVal _LiquidAssets As LiquidAssets, ByVal _ToDate As Date) As Double
        ' The cutoff is the start of the day after _ToDate, so any time given for a day counts
        ' that whole day. Only cassa documents with a
        ' non-empty DocumentNumber count, so drafts never move the balance. InTransaction also
        ' counts changes held in this session that are not yet committed.
        Dim _XPCollectionGLCash As XPCollection(Of GLCassa) = New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("LiquidAssets_Cassa=? and DateExecution<? and DocumentNumber<>''", _LiquidAssets, DateAdd(DateInterval.Minute, 1440, _ToDate.Date)))
        Dim _TotalInAmountHUF As Double = 0
        Dim _TotalOutAmountHUF As Double = 0
        For Each _GLCassa As GLCassa In _XPCollectionGLCash
            For Each _glrows As GLRows In _GLCassa.GLRows
                _TotalInAmountHUF += _glrows.InAmountHUF
                _TotalOutAmountHUF += _glrows.OutAmountHUF
            Next
        Next


        ' The result is In minus Out over every row of the matching documents. For example, rows
        ' with In 50000, Out 12000 and Out 3000 give 35000.
        Return _TotalInAmountHUF - _TotalOutAmountHUF
    End Function

    Public Function GetBallanceDEV(ByVal _LiquidAssets As LiquidAssets, ByVal _ToDate As Date) As Double
        ' Same query and day cutoff as GetBallanceHUF, but summing the foreign-currency In and Out
        ' columns.
        Dim _XPCollectionGLCash As XPCollection(Of GLCassa) = New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("LiquidAssets_Cassa=? and DateExecution<? and DocumentNumber<>''", _LiquidAssets, DateAdd(DateInterval.Minute, 1440, _ToDate.Date)))
        Dim _TotalInAmountDEV As Double = 0
        Dim _TotalOutAmountDEV As Double = 0
        For Each _GLCassa As GLCassa In _XPCollectionGLCash
            For Each _glrows As GLRows In _GLCassa.GLRows
                _TotalInAmountDEV += _glrows.InAmountDEV
                _TotalOutAmountDEV += _glrows.OutAmountDEV
            Next
        Next
        Return _TotalInAmountDEV - _TotalOutAmountDEV
    End Function

    ''' <summary>
    ''' Replays the balance of _p_LiquidAssets in date order over its numbered, non-storno documents
    ''' plus _p_GLCassa itself. The Oid clause includes _p_GLCassa even without a number. Returns
    ''' the DateExecution of the first document after which the running balance drops below zero, or
    ''' the fixed date assigned before the loop when that never happens.
    ''' </summary>
    Public Function CheckIsNegative(ByVal _ocur As XPObjectSpace, ByVal _p_LiquidAssets As LiquidAssets, ByVal _p_GLCassa As GLCassa) As Date
        Dim _BallanceHUF As Double = 0
        Dim _BallanceDEV As Double = 0
        Dim _BallanceIsNegative As Boolean = False
        Dim _DateExecution As Date = Nothing

        ' InTransaction lets changes still held in this object space, such as new rows of
        ' _p_GLCassa, take part in the query.
        Dim _XPCollectionGLCash As XPCollection(Of GLCassa) = New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, _ocur.Session, CriteriaOperator.Parse("(LiquidAssets_Cassa=? and IsStorno=False and DocumentNumber<>'') or Oid=?", _p_LiquidAssets, _p_GLCassa.Oid))
        ' Ascending DateExecution order turns the per-document sums into a running balance over
        ' time.
        _XPCollectionGLCash.Sorting.Add(New SortProperty("DateExecution", SortingDirection.Ascending))
        _DateExecution = #1/1/1980#

        For Each _GLCassa As GLCassa In _XPCollectionGLCash
            For Each _glrows As GLRows In _GLCassa.GLRows
                _BallanceHUF += _glrows.InAmountHUF - _glrows.OutAmountHUF
                _BallanceDEV += _glrows.InAmountDEV - _glrows.OutAmountDEV
            Next
            ' Which balance is tested depends on the currency of this instance's
            ' LiquidAssets_Cassa: HUF for a HUF cassa, the foreign column otherwise. For example,
            ' running HUF balances of 10000, 4000 and -500 stop at the third document and return
            ' its date.
            If LiquidAssets_Cassa.CurrencyName.ShortName = "HUF" Then
                If _BallanceHUF < 0 Then
                    _BallanceIsNegative = True
                    _DateExecution = _GLCassa.DateExecution
                    Exit For
                End If
            Else
                If _BallanceDEV < 0 Then
                    _BallanceIsNegative = True
                    _DateExecution = _GLCassa.DateExecution
                    Exit For
                End If
            End If

        Next
        Return _DateExecution
    End Function

    ''' <summary>
    ''' Same replay as CheckIsNegative, but the passed document is left out by Oid. The result is
    ''' the first date on which the cassa's running balance goes negative without that document.
    ''' </summary>
    Public Function CheckIsNegativeifStorno(ByVal _ocur As XPObjectSpace, ByVal _GLCassaifStorno As GLCassa) As Date
        Dim _BallanceHUF As Double = 0
        Dim _BallanceDEV As Double = 0
        Dim _BallanceIsNegative As Boolean = False
        Dim _DateExecution As Date = Nothing

        Dim _XPCollectionGLCash As XPCollection(Of GLCassa) = New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, _ocur.Session, CriteriaOperator.Parse("LiquidAssets_Cassa=? and IsStorno=False and DocumentNumber<>'' and Oid<>?", _GLCassaifStorno.LiquidAssets_Cassa, _GLCassaifStorno.Oid))
        _XPCollectionGLCash.Sorting.Add(New SortProperty("DateExecution", SortingDirection.Ascending))
        _DateExecution = #1/1/1980#

        For Each _GLCassa As GLCassa In _XPCollectionGLCash
            For Each _glrows As GLRows In _GLCassa.GLRows
                _BallanceHUF += _glrows.InAmountHUF - _glrows.OutAmountHUF
                _BallanceDEV += _glrows.InAmountDEV - _glrows.OutAmountDEV
            Next
            If LiquidAssets_Cassa.CurrencyName.ShortName = "HUF" Then
                If _BallanceHUF < 0 Then
                    _BallanceIsNegative = True
                    _DateExecution = _GLCassa.DateExecution
                    Exit For
                End If
            Else
                If _BallanceDEV < 0 Then
                    _BallanceIsNegative = True
                    _DateExecution = _GLCassa.DateExecution
                    Exit For
                End If
            End If

        Next
        Return _DateExecution
    End Function

    ''' <summary>
    ''' Opens a preview of the cassa's ReportData, filtered to rows whose GLHeader is this document.
    ''' The preview is shown only when _GLCassa and its ReportData are present.
    ''' </summary>
    Public Sub PrintCassaDocument(ByVal _GLCassa As GLCassa, ByVal _ocur As XPObjectSpace, ByVal _Frame As Frame)
        If _GLCassa IsNot Nothing Then
            ' The document is passed as GLHeader so the criteria parameter matches the report's
            ' GLHeader column.
            Dim _GLHeader As GLHeader = _GLCassa
            Dim _ReportData = _GLCassa.LiquidAssets_Cassa.ReportData
            If _ReportData IsNot Nothing Or (_GLCassa Is Nothing) Then
                _Frame.GetController(Of ReportServiceController).ShowPreview(_ReportData, CriteriaOperator.Parse("GLHeader=?", _GLHeader), True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True while the partner stays within the monthly limit. The month's matching rows are
    ''' added on top of the current document's amounts passed in.
    ''' </summary>
    Public Function CheckIfPartnerCashFlowsInMonthGreaterThan1500000(ByVal _ocur As XPObjectSpace, ByVal _p_GLCassa As GLCassa, ByVal _p_Customers As Customers, ByVal _p_DateExecution As Date, ByVal _p_CurrentInAmountHUF As Double, ByVal _p_CurrentOutAmountHUF As Double) As Boolean
        Dim _CanBePaid As Boolean = True
        Dim _InAmountHUF As Double = _p_CurrentInAmountHUF
        Dim _OutAmountHUF As Double = _p_CurrentOutAmountHUF

        ' Only rows whose header is no longer editable and falls in the same year and month as
        ' this document are read. Of those, only cash document rows of _p_Customers are
        ' added.
        Dim _xPCollection As XPCollection(Of GLRows) = New XPCollection(Of GLRows)(_ocur.Session, CriteriaOperator.Parse("GetYear(GLHeader.DateExecution)=? and GetMonth(GLHeader.DateExecution)=? and GLHeader.IsEditable=False", _p_GLCassa.DateExecution.Year, _p_GLCassa.DateExecution.Month))

        For Each _GLRows As GLRows In _xPCollection
            ' Header type and customer are filtered in memory after the query, so every matching
            ' row of the month is loaded first. Is compares object references.
            If TypeOf _GLRows.GLHeader Is GLCassa AndAlso _GLRows.Customer Is _p_Customers Then
                _InAmountHUF += _GLRows.InAmountHUF
                _OutAmountHUF += _GLRows.OutAmountHUF
            End If
        Next
        ' Incoming fails at exactly 1500000, outgoing only above it. For example, 500000 incoming
        ' now plus 1000000 already in the month gives 1500000 and returns False.
        If _InAmountHUF >= 1500000 Or _OutAmountHUF > 1500000 Then
            _CanBePaid = False
        Else
            _CanBePaid = True
        End If
        Return _CanBePaid
    End Function
#End Region

#Region "VISUAL PROPERTIES"
    ''' <summary>
    ''' List-view icon: a set GLClosingTime wins first, then IsStorno, otherwise the edit icon is
    ''' shown.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public ReadOnly Property Image1() As System.Drawing.Image
        Get
            If GLClosingTime IsNot Nothing Then
                Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("lock_warning").Image
            Else
                If Me.IsStorno = True Then
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("document_delete").Image
                Else
                    Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("edit").Image
                End If
            End If
        End Get
    End Property


    ''' <summary>
    ''' Foreign amount of the entry; it must be positive for a non-HUF document outside cash type 2.
    ''' The setter stores it in the base class, then derives the HUF amount and the second amount.
    ''' </summary>
    <RuleValueComparison("GLCassa-row_AmountDEV", "aToTable_GLCassa_Contexts", ValueComparisonType.GreaterThan, 0, TargetCriteria:="CurrencyName.ShortName != 'HUF' and row_CashType !=2 ")>
    Public Overrides Property row_AmountDEV() As Double
        Get
            Return MyBase.row_AmountDEV
        End Get
        Set(ByVal value As Double)
            MyBase.row_AmountDEV = value

            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso LiquidAssets_Cassa IsNot Nothing Then
                If row_CurrencyName2 Is Nothing Then
                    row_CurrencyName2 = LiquidAssets_Cassa.CurrencyName
                End If
                ' The HUF amount is only updated once a positive rate exists. As in the
                ' row_CurrencyRate setter, the rate is rounded to 2 decimals.
                If row_CurrencyRate > 0 Then
                    row_AmountHUF = value * Math.Round(row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                End If

                ' For a foreign cassa, a HUF second currency mirrors the HUF amount. A different
                ' foreign currency gets the amount times the cross rate rounded to 2 decimals, for
                ' example 100 * 1.0957 becomes 100 * 1.10 = 110. Assigning row_AmountDEV2 runs its
                ' setter, which then re-derives row_CurrencyRate2 as 110 / 100 = 1.1.
                If LiquidAssets_Cassa.CurrencyName.ShortName <> "HUF" Then
                    If row_CurrencyName2.ShortName = "HUF" Then
                        row_AmountDEV2 = row_AmountHUF
                    ElseIf LiquidAssets_Cassa.CurrencyName.ShortName <> row_CurrencyName2.ShortName Then
                        row_AmountDEV2 = row_AmountDEV * (Math.Round(row_CurrencyRate2, 2, MidpointRounding.AwayFromZero))
                    End If
                End If
            End If


        End Set
    End Property

    ''' <summary>
    ''' HUF amount of the entry, stored in the base class. Only a HUF cassa with a different second
    ''' currency reacts here, converting into row_AmountDEV2 at row_CurrencyRate. For a foreign
    ''' cassa, the HUF figure is produced by the row_AmountDEV and row_CurrencyRate setters instead.
    ''' </summary>
    Public Overrides Property row_AmountHUF() As Double
        Get
            Return MyBase.row_AmountHUF
        End Get
        Set(ByVal value As Double)
            MyBase.row_AmountHUF = value

            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso LiquidAssets_Cassa IsNot Nothing Then
                If row_CurrencyName2 Is Nothing Then
                    row_CurrencyName2 = LiquidAssets_Cassa.CurrencyName
                End If
                If LiquidAssets_Cassa.CurrencyName.ShortName = "HUF" Then
                    If LiquidAssets_Cassa.CurrencyName.ShortName <> row_CurrencyName2.ShortName Then
                        If row_CurrencyRate <> 0 Then
                            row_AmountDEV2 = Math.Round(row_AmountHUF / row_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                        End If
                    End If
                End If
            End If

        End Set
    End Property

    Public Overrides Property row_Controlling() As Controlling
        Get
            Return MyBase.row_Controlling
        End Get
        Set(ByVal value As Controlling)
            MyBase.row_Controlling = value

            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                If value IsNot Nothing Then
                    ' Choosing a controlling item also picks its chart of accounts for the
                    ' document's year. Clearing the item leaves row_ChartOfAccounts unchanged.
                    row_ChartOfAccounts = value.GetChartOfAccounts(Me.DateExecution.Year, False)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Adds a validation rule to the inherited customer: it is required in the to-table context
    ''' unless row_PartnerType is -1. The accessors only pass the value through to the base.
    ''' </summary>
    <RuleRequiredField("GLHeader.row_Customer.GLCassa", "aToTable_GLCassa_Contexts", TargetCriteria:="row_PartnerType<>-1")>
    Public Overrides Property row_Customer As Customers
        Get
            Return MyBase.row_Customer
        End Get
        Set(value As Customers)
            MyBase.row_Customer = value
        End Set
    End Property
#End Region

End Class
