' Persistent XPO business object for an incoming order header in an XAF application. It holds the
' order's customers, parameters, dates, payment, shipment and quality options, brutto totals, and
' the associated row, VAT-summary, acknowledgement and attachment collections. Class-level
' appearance rules lock fields once they are filled or once IsEditable is False, and they hide row
' tabs and row actions until the required header fields exist. Non-persistent row_ and row_o_
' properties act as an input buffer that is validated only in the aToTable_OrderIn and
' aToTable_OrderInOther_Context rule contexts. Each save of a live object stamps creator data,
' draws a document number when it is empty, reassigns row VAT by export mode and re-sums the
' totals through RecalculateHeaderTotalBrutto. RecalculateOrder instead rebuilds the per-VAT
' summary rows, and SubjectToApproval runs it over the customer's open orders before comparing
' their volume against a configured limit.
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' DocumentNumber is filled only in OnSaving, so the rows, acknowledgement and delivery-note tabs
''' stay hidden until the header has been saved once with OrderInParameters, CustomersFrom and
''' Customers chosen. The row-adding actions need only those three fields. Rules with the criteria
''' 1=1 always disable their targets. The HUF list-price editor shows only for HUF orders, and the
''' DEV editor only for orders in other currencies.
''' </summary>
<DefaultClassOptions(), NavigationItem("BusinessTransactions")> _
   <Appearance("OrderInHeader.Customers.DisableEditor", TargetItems:="Customers", Criteria:="IsNull(Contacts) = False", Context:="DetailView", Enabled:=False)>
<Appearance("Disable all properties when IsEditable = False", Enabled:=False, TargetItems:="OrderInParameters;CustomersFrom;Customers;DocumentNumber;Contacts;DateCreated;DateExecution;ObjectCreated;IsEditable;IsStorno", Criteria:="IsEditable = False", Context:="DetailView")> _
<Appearance("Disable Customers when is not empty in OrderIn", Enabled:=False, TargetItems:="Customers", Criteria:="IsNull(DocumentNumber) = False", Context:="DetailView")>
<Appearance("Disable CustomresFrom when is not empty in CustomresFrom", Enabled:=False, TargetItems:="CustomersFrom", Criteria:="IsNull(CustomersFrom) = False", Context:="DetailView")>
<Appearance("Disable CRM_Opportunities when is not empty in CRM_Opportunities", Enabled:=False, TargetItems:="CRM_Opportunities", Criteria:="IsNull(CRM_Opportunities) = False", Context:="DetailView")>
<Appearance("Disable CRM_Opportunities when IsEditable=False", Enabled:=False, TargetItems:="CRM_Opportunities", Criteria:="IsEditable=False", Context:="DetailView")>
<Appearance("Hide Tab_OrderInRows", AppearanceItemType.LayoutItem, "IsNull(DocumentNumber) Or IsNull(OrderInParameters) Or (IsNull(CustomersFrom) Or IsNull(Customers))", TargetItems:="Tab_OrderInRows", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide Tab_OrderInAcknoledgement", AppearanceItemType.LayoutItem, "IsNull(DocumentNumber) Or IsNull(OrderInParameters) Or (IsNull(CustomersFrom) Or IsNull(Customers))", TargetItems:="Tab_OrderInAcknoledgement", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide Tab_DeliveryNoteOutRows", AppearanceItemType.LayoutItem, "IsNull(DocumentNumber) Or IsNull(OrderInParameters) Or (IsNull(CustomersFrom) Or IsNull(Customers))", TargetItems:="Tab_DeliveryNoteOutRows", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide AddRows and RemoveRows", AppearanceItemType.Action, "IsNull(OrderInParameters) Or (IsNull(CustomersFrom) Or IsNull(Customers))", TargetItems:="aToTable_OrderIn;aToTableD_OrderIn;aToTable_OrderInOther;aToTableD_OrderInOther", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide AddRows and RemoveRows when IsEditable=False", AppearanceItemType.Action, "IsEditable=False", TargetItems:="aToTable_OrderIn;aToTableD_OrderIn;aToTable_OrderInOther;aToTableD_OrderInOther", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide row_Products and row_QTT when IsEditable=False", AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="row_o_DiscountPercent;row_o_ListPriceDEV;row_o_ListPriceHUF;row_o_VAT;row_o_Units;row_o_QTT;row_o_Description;row_o_ShortName;row_Products;row_QTT", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide DEV properties when CurrencyName = HUF", AppearanceItemType.ViewItem, "OrderInParameters.CurrencyName.ShortName = 'HUF'", TargetItems:="row_o_ListPriceDEV", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide HUF properties when CurrencyName != HUF", AppearanceItemType.ViewItem, "OrderInParameters.CurrencyName.ShortName != 'HUF'", TargetItems:="row_o_ListPriceHUF", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide row_ info when IsEditable=False OrderIn", AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="row_Products; row_QTT; row_o_ShortName;row_o_Description; row_o_QTT; row_o_Units; row_o_VAT; row_o_ListPriceHUF; row_o_ListPriceDEV; row_o_DiscountPercent", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide aGenerateStorageOutFromOrderIn when IsEditable=False", AppearanceItemType.Action, "IsEditable=False", TargetItems:="aGenerateStorageOutFromOrderIn", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide aGenerateStorageOutFromOrderInFIFO when IsEditable=False", AppearanceItemType.Action, "IsEditable=False", TargetItems:="aGenerateStorageOutFromOrderInFIFO", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide aGenerateStorageOutFromOrderInBack when IsEditable=False", AppearanceItemType.Action, "IsEditable=False", TargetItems:="aGenerateStorageOutFromOrderInBack", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide aProductFinder when IsEditable=False", AppearanceItemType.Action, "IsEditable=False", TargetItems:="aProductFinder", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide aGenerateOrderOutTempFromOrderIn when IsEditable=False", AppearanceItemType.Action, "IsEditable=False", TargetItems:="aGenerateOrderOutTempFromOrderIn", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Disable ObjectCreated OrderInHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("Disable UserCreated OrderInHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
<Appearance("Hide row_APCSheetByProducts", AppearanceItemType.ViewItem, "OrderInParameters.IsAPCSheet<>True", TargetItems:="row_APCSheetByProducts", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("OrderInHeader - Disable OfferOutHeader all times", AppearanceItemType.ViewItem, "1=1", TargetItems:="OfferOutHeader", Enabled:=False)>
Public Class OrderInHeader
    Inherits BaseObject

    ''' <summary>
    ''' XPO builds both new and loaded instances through this session constructor. Default values go
    ''' in AfterConstruction, which XPO calls only for newly created objects.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' All three dates come from GetSQLTime for the object's session. ObjectCreated is stamped
        ' again on the first save, so it reflects save time rather than construction time.
        DateCreated = GetSQLTime(Session)
        DateExecution = GetSQLTime(Session)
        ObjectCreated = GetSQLTime(Session)
        ' Pre-fills the other-row input buffer with the VAT and unit flagged DefaultForBusinnes.
        ' FindObject leaves them Nothing when no such record exists, and the row_o_ required-field
        ' rules then report the empty field.
        row_o_VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
        row_o_Units = Session.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
    End Sub

    ''' <summary>
    ''' Runs on every commit of this object. The whole body is skipped for deleted objects, so
    ''' deleting an order triggers neither number generation nor row recalculation.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Not IsDeleted Then
            ' Creator data is set only on the first save, so later saves keep the original user
            ' and timestamp.
            If Session.IsNewObject(Me) Then
                ObjectCreated = GetSQLTime(Session)
                ' The current security user is fetched again by key in this object's session, so
                ' the UserCreated reference belongs to the same session as the order.
                UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            End If

            ' A number is drawn only while DocumentNumber is empty, so it stays stable across
            ' later saves. A clone starts with an empty number because the property is
            ' NonCloneable, and it receives a fresh number here.
            If String.IsNullOrEmpty(DocumentNumber) Then
                DocumentNumber = OrderInParameters.NumberGenerator.GetNewNumber(OrderInParameters.NumberGenerator, "", "")
            End If
            ' Totals are rebuilt on every save. This also reassigns each row's VAT and saves the
            ' rows inside the same commit.
            RecalculateHeaderTotalBrutto()

            ' Shipment and quality options from the parameters are only fallbacks. They fill
            ' fields that are still empty after the Customers setter has copied the customer's
            ' values. PaymentOption has no fallback here.
            If OrderInParameters IsNot Nothing Then
                If ShipmentOption Is Nothing And OrderInParameters.ShipmentOption IsNot Nothing Then
                    ShipmentOption = OrderInParameters.ShipmentOption
                End If
                If QualityOption Is Nothing And OrderInParameters.QualityOption IsNot Nothing Then
                    QualityOption = OrderInParameters.QualityOption
                End If
            End If
        End If

    End Sub

#Region "Columns"
    Private _OrderInParameters As OrderInParameters
    ''' <summary>
    ''' Required on save. ImmediatePostData makes the view re-evaluate the appearance rules (tabs,
    ''' currency-dependent price editors) as soon as this value changes. The lookup lists only
    ''' parameter sets of the selected CustomersFrom.
    ''' </summary>
    <RuleRequiredField("ROrderInHeader.OrderInParameters", DefaultContexts.Save), ImmediatePostData()> _
     <DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")> _
    Public Property OrderInParameters() As OrderInParameters
        Get
            Return _OrderInParameters
        End Get
        Set(ByVal value As OrderInParameters)
            SetPropertyValue("OrderInParameters", _OrderInParameters, value)
        End Set
    End Property

    Private _OfferOutHeader As OfferOutHeader
    ''' <summary>
    ''' The lookup lists only offers of the same CustomersFrom. An appearance rule keeps this field
    ''' disabled in the UI at all times.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom'")> _
    Public Property OfferOutHeader() As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(ByVal value As OfferOutHeader)
            SetPropertyValue("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' Required on save. Once it has a value an appearance rule disables it, so it can be chosen in
    ''' the detail view only while it is empty.
    ''' </summary>
    <RuleRequiredField("OrderInHeader.CustomersFrom", DefaultContexts.Save)> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    ''' <summary>
    ''' Required on save. The editor is disabled once Contacts or DocumentNumber has a value.
    ''' </summary>
    <RuleRequiredField("OrderInHeader.Customers", DefaultContexts.Save)> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)

            ' Defaults are copied only for interactive assignments, not while the session loads or
            ' saves objects, so reading an order from the database never overwrites its options.
            ' Each option is copied only when the customer has one and the header's own field is
            ' still empty. For example, if the header already has a PaymentOption but no
            ' ShipmentOption, only the customer's shipment and quality options are considered.
            If (Not Session.IsObjectsSaving) And (Not Session.IsObjectsLoading) Then
                If value IsNot Nothing Then
                    If value.PaymentOption IsNot Nothing And PaymentOption Is Nothing Then
                        PaymentOption = value.PaymentOption
                    End If
                    If value.ShipmentOption IsNot Nothing And ShipmentOption Is Nothing Then
                        ShipmentOption = value.ShipmentOption
                    End If
                    If value.QualityOption IsNot Nothing And QualityOption Is Nothing Then
                        QualityOption = value.QualityOption
                    End If
                End If
            End If


        End Set
    End Property

    Private _CustomersRefNumber As String
    Public Property CustomersRefNumber() As String
        Get
            Return _CustomersRefNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CustomersRefNumber", _CustomersRefNumber, value)
        End Set
    End Property

    Private _DocumentNumber As String
    <NonCloneable()> _
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Private _Contacts As Contacts
    ''' <summary>
    ''' Required on save. The lookup offers the chosen customer's contacts; while Customers is
    ''' Nothing, the custom criteria Oid=Oid matches every contact. ImmediatePostData lets the
    ''' Customers editor lock as soon as a contact is picked.
    ''' </summary>
    <RuleRequiredField("OrderInHeader.Contacts", DefaultContexts.Save), DataSourceProperty("Customers.Contacts", DevExpress.Persistent.Base.DataSourcePropertyIsNullMode.CustomCriteria, "Oid=Oid"), ImmediatePostData()> _
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue("Contacts", _Contacts, value)
        End Set
    End Property

    Private _DateCreated As Date
    ''' <summary>
    ''' DateCreated and DateExecution are both set from GetSQLTime at construction and are not
    ''' carried over by cloning.
    ''' </summary>
    <NonCloneable()> _
    Public Property DateCreated() As Date
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateCreated", _DateCreated, value)
        End Set
    End Property

    Private _DateExecution As Date
    <NonCloneable()> _
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' Set at construction, overwritten on the first save, and kept read-only in the UI by an
    ''' appearance rule.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    ''' <summary>
    ''' Filled only in OnSaving for new objects, and always disabled in the UI.
    ''' </summary>
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property


    ''' <summary>
    ''' Starts as True. When False, appearance rules disable most header fields and hide the row,
    ''' product-finder and generation actions. SubjectToApproval counts only orders with IsEditable
    ''' True as open.
    ''' </summary>
    Private _IsEditable As Boolean = True
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property

    Private _IsStorno As Boolean = False
    Public Property IsStorno() As Boolean
        Get
            Return _IsStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsStorno", _IsStorno, value)
        End Set
    End Property

    ''' <summary>
    ''' Written both by RecalculateHeaderTotalBrutto, which sums row brutto values, and by
    ''' RecalculateOrder, which sums rounded per-VAT brutto amounts. Whichever ran last determines
    ''' the stored value. TotalBruttoDEV below follows the same rule.
    ''' </summary>
    Private _TotalBruttoHUF As Double = 0.0R
    Public Property TotalBruttoHUF() As Double
        Get
            Return _TotalBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalBruttoHUF", _TotalBruttoHUF, value)
        End Set
    End Property

    Private _TotalBruttoDEV As Double = 0.0R
    Public Property TotalBruttoDEV() As Double
        Get
            Return _TotalBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalBruttoDEV", _TotalBruttoDEV, value)
        End Set
    End Property

    Private _PaymentOption As PaymentOption
    ''' <summary>
    ''' Filled from the selected customer when empty. SubjectToApproval continues past its first
    ''' checks only when the order has a payment option.
    ''' </summary>
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue("PaymentOption", _PaymentOption, value)
        End Set
    End Property

    Private _ShipmentOption As ShipmentOption
    ''' <summary>
    ''' Filled first from the customer, then at save from OrderInParameters if it is still empty.
    ''' QualityOption follows the same two steps.
    ''' </summary>
    Public Property ShipmentOption() As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Private _QualityOption As QualityOption
    Public Property QualityOption() As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue("QualityOption", _QualityOption, value)
        End Set
    End Property

    Private _PermissionAllowed As Boolean
    Public Property PermissionAllowed() As Boolean
        Get
            Return _PermissionAllowed
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("PermissionAllowed", _PermissionAllowed, value)
        End Set
    End Property

    Private _WorkflowSystemSteps As WorkflowSystemSteps
    <DataSourceCriteria("WorkflowSystem.CustomersFrom = '@This.OrderInParameters.WorkflowSystem'")> _
    Public Property WorkflowSystemSteps() As WorkflowSystemSteps
        Get
            Return _WorkflowSystemSteps
        End Get
        Set(ByVal value As WorkflowSystemSteps)
            SetPropertyValue("WorkflowSystemSteps", _WorkflowSystemSteps, value)
        End Set
    End Property

    Private _CRM_Opportunities As CRM_Opportunities
    ''' <summary>
    ''' Reference side of the association with CRM_Opportunities. The editor locks once a value is
    ''' set or when IsEditable is False.
    ''' </summary>
    <Association("CRM_Opportunities-OrderInHeader", GetType(CRM_Opportunities))> _
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

    Private _row_Products As ProductSelect
    ''' <summary>
    ''' Non-persistent input buffer for adding a product row, never stored. It is validated only in
    ''' the aToTable_OrderIn context, where a product is required and row_QTT must be at least
    ''' 0.0001.
    ''' </summary>
    <NonPersistent(), RuleRequiredField("OrderInHeader-row_Products", "aToTable_OrderIn"), VisibleInListView(False)> _
    Public Property row_Products() As ProductSelect
        Get
            Return _row_Products
        End Get
        Set(ByVal value As ProductSelect)
            SetPropertyValue("row_Products", _row_Products, value)
        End Set
    End Property

    Private _row_QTT As Double
    <NonPersistent(), RuleRange("OrderInHeader-row_QTT", "aToTable_OrderIn", 0.0001, Double.MaxValue), VisibleInListView(False)> _
    Public Property row_QTT() As Double
        Get
            Return _row_QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_QTT", _row_QTT, value)
        End Set
    End Property

    Private _row_DiscountPercent As Double
    <NonPersistent(), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public Property row_DiscountPercent() As Double
        Get
            Return _row_DiscountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_DiscountPercent", _row_DiscountPercent, value)
        End Set
    End Property

    Private _row_APCSheetByProducts As APCSheetByProducts
    ''' <summary>
    ''' Required only when the parameters have IsAPCSheet True, matching the appearance rule that
    ''' hides it otherwise. The lookup lists only sheet lines whose header matches this order's
    ''' Customers and CustomersFrom.
    ''' </summary>
    <NonPersistent(), RuleRequiredField("OrderInHeader-row_APCSheetByProducts", "aToTable_OrderIn", TargetCriteria:="OrderInParameters.IsAPCSheet=True"), DataSourceCriteria("APCSheetHeader.Customers='@This.Customers' and APCSheetHeader.CustomersFrom='@This.CustomersFrom'")> _
    Public Property row_APCSheetByProducts() As APCSheetByProducts
        Get
            Return _row_APCSheetByProducts
        End Get
        Set(ByVal value As APCSheetByProducts)
            SetPropertyValue("row_APCSheetByProducts", _row_APCSheetByProducts, value)
        End Set
    End Property

    Private _row_ListPriceHUF As Double
    ''' <summary>
    ''' Non-persistent like the other row_ fields, and carries no validation rule. row_ListPriceDEV
    ''' below is the same.
    ''' </summary>
    <NonPersistent()> _
    Public Property row_ListPriceHUF() As Double
        Get
            Return _row_ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_ListPriceHUF", _row_ListPriceHUF, value)
        End Set
    End Property

    Private _row_ListPriceDEV As Double
    <NonPersistent()> _
    Public Property row_ListPriceDEV() As Double
        Get
            Return _row_ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_ListPriceDEV", _row_ListPriceDEV, value)
        End Set
    End Property

    Private _row_o_APCSheetByProducts As APCSheetByProducts
    ''' <summary>
    ''' Same role as row_APCSheetByProducts, but for other rows, and validated in the
    ''' aToTable_OrderInOther_Context context.
    ''' </summary>
    <NonPersistent(), RuleRequiredField("OrderInHeader-row_o_APCSheetByProducts", "aToTable_OrderInOther_Context", TargetCriteria:="OrderInParameters.IsAPCSheet=True"), DataSourceCriteria("APCSheetHeader.Customers='@This.Customers' and APCSheetHeader.CustomersFrom='@This.CustomersFrom'")> _
    Public Property row_o_APCSheetByProducts() As APCSheetByProducts
        Get
            Return _row_o_APCSheetByProducts
        End Get
        Set(ByVal value As APCSheetByProducts)
            SetPropertyValue("row_o_APCSheetByProducts", _row_o_APCSheetByProducts, value)
        End Set
    End Property

    Private _row_o_CustomsTariffs As CustomsTariffs
    ''' <summary>
    ''' Tariff, short name, description, units and VAT of an other row are all required in the
    ''' aToTable_OrderInOther_Context context.
    ''' </summary>
    <NonPersistent(), RuleRequiredField("OrderInHeader-row_o_CustomsTariffs", "aToTable_OrderInOther_Context"), VisibleInListView(False)> _
    Public Property row_o_CustomsTariffs() As CustomsTariffs
        Get
            Return _row_o_CustomsTariffs
        End Get
        Set(ByVal value As CustomsTariffs)
            SetPropertyValue("row_o_CustomsTariffs", _row_o_CustomsTariffs, value)
        End Set
    End Property

    Private _row_o_ShortName As String
    <NonPersistent(), RuleRequiredField("OrderInHeader-row_o_ShortName", "aToTable_OrderInOther_Context"), VisibleInListView(False)> _
    Public Property row_o_ShortName() As String
        Get
            Return _row_o_ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_o_ShortName", _row_o_ShortName, value)
        End Set
    End Property

    Private _row_o_Description As String
    <NonPersistent(), RuleRequiredField("OrderInHeader-row_o_Description", "aToTable_OrderInOther_Context"), VisibleInListView(False)> _
    Public Property row_o_Description() As String
        Get
            Return _row_o_Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_o_Description", _row_o_Description, value)
        End Set
    End Property

    Private _row_o_QTT As Double
    ''' <summary>
    ''' Unlike row_QTT, a quantity of zero passes here because the comparison is
    ''' greater-than-or-equal.
    ''' </summary>
    <NonPersistent(), RuleValueComparison("OrderInHeader-row_o_QTT", "aToTable_OrderInOther_Context", ValueComparisonType.GreaterThanOrEqual, 0), VisibleInListView(False)> _
    Public Property row_o_QTT() As Double
        Get
            Return _row_o_QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_o_QTT", _row_o_QTT, value)
        End Set
    End Property

    Private _row_o_Units As Units
    <NonPersistent(), RuleRequiredField("OrderInHeader-row_o_Units", "aToTable_OrderInOther_Context"), VisibleInListView(False)> _
    Public Property row_o_Units() As Units
        Get
            Return _row_o_Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue("row_o_Units", _row_o_Units, value)
        End Set
    End Property

    Private _row_o_VAT As VAT
    <NonPersistent(), RuleRequiredField("OrderInHeader-row_o_VAT", "aToTable_OrderInOther_Context"), VisibleInListView(False)> _
    Public Property row_o_VAT() As VAT
        Get
            Return _row_o_VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("row_o_VAT", _row_o_VAT, value)
        End Set
    End Property

    Private _row_o_ListPriceHUF As Double
    ''' <summary>
    ''' Only the price matching the order currency is range-checked. HUF orders must give a
    ''' row_o_ListPriceHUF of at least 0.0001, while other currencies check row_o_ListPriceDEV
    ''' below. The unchecked price is also hidden by an appearance rule.
    ''' </summary>
    <NonPersistent(), RuleRange("OrderInHeader-row_o_ListPriceHUF", "aToTable_OrderInOther_Context", 0.0001, Double.MaxValue, TargetCriteria:="OrderInParameters.CurrencyName.ShortName = 'HUF'"), VisibleInListView(False)> _
    Public Property row_o_ListPriceHUF() As Double
        Get
            Return _row_o_ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_o_ListPriceHUF", _row_o_ListPriceHUF, value)
        End Set
    End Property

    Private _row_o_ListPriceDEV As Double
    <NonPersistent(), RuleRange("OrderInHeader-row_o_ListPriceDEV", "aToTable_OrderInOther_Context", 0.0001, Double.MaxValue, TargetCriteria:="OrderInParameters.CurrencyName.ShortName != 'HUF'"), VisibleInListView(False)> _
    Public Property row_o_ListPriceDEV() As Double
        Get
            Return _row_o_ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_o_ListPriceDEV", _row_o_ListPriceDEV, value)
        End Set
    End Property

    Private _row_o_DiscountPercent As Double
    ''' <summary>
    ''' The range runs from 0 to 99, so a discount of 100 is rejected.
    ''' </summary>
    <NonPersistent(), RuleRange("OrderInHeader-row_o_DiscountPercent", "aToTable_OrderInOther_Context", 0, 99), VisibleInListView(False)> _
    Public Property row_o_DiscountPercent() As Double
        Get
            Return _row_o_DiscountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_o_DiscountPercent", _row_o_DiscountPercent, value)
        End Set
    End Property

    ''' <summary>
    ''' Per-VAT summary rows, deleted and rebuilt by RecalculateOrder.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("OrderInHeader-OrderInHeaderVAT", GetType(OrderInHeaderVAT))> _
    Public ReadOnly Property OrderInHeaderVAT() As XPCollection(Of OrderInHeaderVAT)
        Get
            Return GetCollection(Of OrderInHeaderVAT)("OrderInHeaderVAT")
        End Get
    End Property

    <VisibleInListView(False)> _
    <Association("OrderInHeader-OrderInAcknowledgementHeader", GetType(OrderInAcknowledgementHeader))> _
    Public ReadOnly Property OrderInAcknowledgementHeader() As XPCollection(Of OrderInAcknowledgementHeader)
        Get
            Return GetCollection(Of OrderInAcknowledgementHeader)("OrderInAcknowledgementHeader")
        End Get
    End Property

    <VisibleInListView(False)> _
    Public ReadOnly Property OrderInTo() As XPCollection(Of OrderInTo)
        Get
            ' Built as a fresh, non-associated collection on every read, filtered through the
            ' rows' header Oid. Adding items to it does not link them to this order.
            Return New XPCollection(Of OrderInTo)(Session, CriteriaOperator.Parse("OrderInRows.OrderInHeader.Oid=?", Me.Oid))
        End Get
    End Property

    ''' <summary>
    ''' Untyped collection on the association named OrderInHeader. RecalculateHeaderTotalBrutto
    ''' iterates it as OrderInRows items.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("OrderInHeader", GetType(OrderInRows))> _
    Public ReadOnly Property OrderInRows() As XPCollection
        Get
            Return GetCollection("OrderInRows")
        End Get
    End Property


    <VisibleInListView(False)> _
    <Association("OrderInHeader-OrderInRowsOther", GetType(OrderInRowsOther))> _
    Public ReadOnly Property OrderInRowsOther() As XPCollection(Of OrderInRowsOther)
        Get
            Return GetCollection(Of OrderInRowsOther)("OrderInRowsOther")
        End Get
    End Property

    <VisibleInDetailView(False), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property DeliveryNoteOutRows() As XPCollection(Of DeliveryNoteOutRows)
        Get
            ' Hidden in all views. It reaches delivery-note rows through storage-out rows that
            ' point back to this order's rows.
            Return New XPCollection(Of DeliveryNoteOutRows)(Session, CriteriaOperator.Parse("StorageOutRowsInRows.StorageOutRows.OrderInRows.OrderInHeader=?", Me))
        End Get
    End Property

    <VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property InvoiceRows() As XPCollection(Of InvoiceRows)
        Get
            ' Collects invoice rows that reference either a normal row or an other row of this
            ' order. Only rows attached to an invoice header with no GCRecord, that is one not
            ' soft-deleted, are kept.
            Return New XPCollection(Of InvoiceRows)(Session, CriteriaOperator.Parse("(OrderInRows.OrderInHeader=? or OrderInRowsOther.OrderInHeader=?) and IsNull(InvoiceHeader.GCRecord)=True and IsNull(InvoiceHeader)=False", Me, Me))
        End Get
    End Property

    <VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property InvoiceAdvance() As XPCollection(Of InvoiceHeader)
        Get
            ' Not tied to this order. It lists every live invoice with IsEditable False, a
            ' non-empty DocumentNumber and an InvoiceTypeBase of eEarnestofTender or
            ' eAdvancePayment for the same Customers and CustomersFrom.
            Return New XPCollection(Of InvoiceHeader)(Session, CriteriaOperator.Parse("IsEditable=False and DocumentNumber !='' and InvoiceType.InvoiceTypeBase in ('eEarnestofTender','eAdvancePayment') and Customers=? and CustomersFrom=? and IsNull(GCRecord)=True", Customers, CustomersFrom))
        End Get
    End Property

    <VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property StorageOutRowsInRows() As XPCollection(Of StorageOutRowsInRows)
        Get
            ' Keeps only links whose storage-out row has a nonzero QTT.
            Return New XPCollection(Of StorageOutRowsInRows)(Session, CriteriaOperator.Parse("StorageOutRows.OrderInRows.OrderInHeader=? and StorageOutRows.QTT<>0", Me))
        End Get
    End Property

    <VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property StorageMoveEvents() As XPCollection(Of StorageMoveEvents)
        Get
            ' Unlike StorageOutRowsInRows, this includes zero-quantity storage-out rows.
            Return New XPCollection(Of StorageMoveEvents)(Session, CriteriaOperator.Parse("StorageOutRows.OrderInRows.OrderInHeader=?", Me))

        End Get
    End Property


    <VisibleInListView(False), VisibleInLookupListView(False)> _
    <Association("OrderInheader-OrderInheaderFileAttachment", GetType(OrderInHeaderFileAttachment))> _
    Public ReadOnly Property OrderInHeaderFileAttachment() As XPCollection(Of OrderInHeaderFileAttachment)
        Get
            Return GetCollection(Of OrderInHeaderFileAttachment)("OrderInHeaderFileAttachment")
        End Get
    End Property

    <VisibleInLookupListView(False), VisibleInListView(False)> _
    Public ReadOnly Property PCIDetail() As XPCollection(Of PCIDetail)
        Get
            ' The criteria 1=2 matches nothing, so this starts as an empty collection that only
            ' gathers the hand-picked details. Without OrderInParameters it is returned empty.
            Dim _retval As New XPCollection(Of PCIDetail)(Session, CriteriaOperator.Parse("1=2"))

            Dim _PCIGroup As XPCollection(Of PCIGroup)
            If Not OrderInParameters Is Nothing Then
                ' The balance field depends on the invoice currency: BallanceHUF for HUF,
                ' BallanceDEV otherwise. Only groups with a negative balance, PartnerType 0 and
                ' the same CustomersFrom, Customers and invoice currency are considered.
                If OrderInParameters.CurrencyName_Invoice.ShortName = "HUF" Then
                    _PCIGroup = New XPCollection(Of PCIGroup)(Session, CriteriaOperator.Parse(" CustomersFrom=? and Customers=?  and PartnerType=0 and CurrencyName=? and BallanceHUF<0", CustomersFrom, Customers, OrderInParameters.CurrencyName_Invoice))
                Else
                    _PCIGroup = New XPCollection(Of PCIGroup)(Session, CriteriaOperator.Parse(" CustomersFrom=? and Customers=?  and PartnerType=0 and CurrencyName=? and BallanceDEV<0", CustomersFrom, Customers, OrderInParameters.CurrencyName_Invoice))
                End If

                ' Each read runs one query for the groups plus one query per group for its
                ' details. Only details whose MainType is 03-Cassa or 02-Bank are kept.
                For Each itm As PCIGroup In _PCIGroup
                    Dim _PCIDetail As New XPCollection(Of PCIDetail)(Session, CriteriaOperator.Parse("PCIGroup=?", itm))
                    For Each itm2 As PCIDetail In _PCIDetail
                        Select Case itm2.MainType
                            Case "03-Cassa", "02-Bank"
                                _retval.Add(itm2)
                            Case Else
                        End Select
                    Next
                Next
            End If

            Return _retval

        End Get
    End Property

#End Region


#Region "Eljarasok"

    ''' <summary>
    ''' Works on the passed order and object space rather than on Me. It deletes the existing
    ''' summary rows and builds one OrderInHeaderVAT for each distinct VAT among the normal rows,
    ''' then again among the other rows. A VAT used in both kinds of rows therefore yields two
    ''' summary rows. Finally it sets both header totals to the sum of the summary brutto amounts.
    ''' </summary>
    Public Sub RecalculateOrder(ByVal _OrderInHeader As OrderInHeader, ByVal _ocur As XPObjectSpace)
        Dim _OrderInHeaderVAT As OrderInHeaderVAT
        Dim _SerialNumber As Long = 1
        Dim _SerialNumber_o As Long = 1
        Dim _Modosita As Boolean = False



        '1. Torlus
        _ocur.Delete(_OrderInHeader.OrderInHeaderVAT)

        '2. Osszesites normal row
        Dim _select As New XPQuery(Of OrderInRows)(_ocur.Session)
        ' Normal rows, like other rows below, are grouped by the row's own VAT. Netto is (list
        ' price minus discount price) times quantity, summed per group.
        For Each itm In (From orderinrow In _select
            Where orderinrow.OrderInHeader.Oid = _OrderInHeader.Oid
            Group By VAT = orderinrow.VAT Into NettoHUF = Sum((orderinrow.ListPriceHUF - orderinrow.DiscountPriceHUF) * orderinrow.QTT), NettoDEV = Sum((orderinrow.ListPriceDEV - orderinrow.DiscountPriceDEV) * orderinrow.QTT), PriceDEVonly = Sum(orderinrow.ListPriceDEV), PriceHUF = Max(orderinrow.DiscountPriceHUF * orderinrow.QTT))
            ' Netto is rounded first and VAT is computed from the rounded netto: HUF to whole
            ' units, DEV to two decimals, halves away from zero. For example, a NettoHUF of 1234.5
            ' with KeyValue 0.27 gives netto 1235, VAT 333.45 rounded to 333, and brutto 1568.
            _OrderInHeaderVAT = _ocur.CreateObject(Of OrderInHeaderVAT)()
            _OrderInHeaderVAT.OrderInHeader = _OrderInHeader
            _OrderInHeaderVAT.AmountNettoHUF = Math.Round(itm.NettoHUF, 0, MidpointRounding.AwayFromZero)
            _OrderInHeaderVAT.AmountVATHUF = 0.0R
            _OrderInHeaderVAT.VAT = itm.VAT
            ' A group whose rows have no VAT gets zero VAT, so its brutto equals its netto.
            If itm.VAT IsNot Nothing Then
                _OrderInHeaderVAT.AmountVATHUF = Math.Round(itm.VAT.KeyValue * _OrderInHeaderVAT.AmountNettoHUF, 0, MidpointRounding.AwayFromZero)
            End If
            _OrderInHeaderVAT.AmountBruttoHUF = _OrderInHeaderVAT.AmountNettoHUF + _OrderInHeaderVAT.AmountVATHUF

            _OrderInHeaderVAT.AmountNettoDEV = Math.Round(itm.NettoDEV, 2, MidpointRounding.AwayFromZero)
            _OrderInHeaderVAT.AmountVATDEV = 0.0R
            If itm.VAT IsNot Nothing Then
                _OrderInHeaderVAT.AmountVATDEV = Math.Round(itm.VAT.KeyValue * _OrderInHeaderVAT.AmountNettoDEV, 2, MidpointRounding.AwayFromZero)
            End If
            _OrderInHeaderVAT.AmountBruttoDEV = _OrderInHeaderVAT.AmountNettoDEV + _OrderInHeaderVAT.AmountVATDEV
            _OrderInHeaderVAT.Save()
            ' Step 4 sums over this collection, so each new summary row is also added to it.
            _OrderInHeader.OrderInHeaderVAT.Add(_OrderInHeaderVAT)
        Next

        '3. Osszesites other row
        Dim _select_o As New XPQuery(Of OrderInRowsOther)(_ocur.Session)
        ' Same computation as for the normal rows, applied to OrderInRowsOther and producing
        ' separate summary rows.
        For Each itm In (From orderinrowo In _select_o
            Where orderinrowo.OrderInHeader.Oid = _OrderInHeader.Oid
            Group By VAT = orderinrowo.VAT Into NettoHUF = Sum((orderinrowo.ListPriceHUF - orderinrowo.DiscountPriceHUF) * orderinrowo.QTT), NettoDEV = Sum((orderinrowo.ListPriceDEV - orderinrowo.DiscountPriceDEV) * orderinrowo.QTT), PriceDEVonly = Sum(orderinrowo.ListPriceDEV), PriceHUF = Max(orderinrowo.DiscountPriceHUF * orderinrowo.QTT))
            _OrderInHeaderVAT = _ocur.CreateObject(Of OrderInHeaderVAT)()
            _OrderInHeaderVAT.OrderInHeader = _OrderInHeader
            _OrderInHeaderVAT.AmountNettoHUF = Math.Round(itm.NettoHUF, 0, MidpointRounding.AwayFromZero)
            _OrderInHeaderVAT.AmountVATHUF = 0.0R
            _OrderInHeaderVAT.VAT = itm.VAT
            If itm.VAT IsNot Nothing Then
                _OrderInHeaderVAT.AmountVATHUF = Math.Round(itm.VAT.KeyValue * _OrderInHeaderVAT.AmountNettoHUF, 0, MidpointRounding.AwayFromZero)
            End If
            _OrderInHeaderVAT.AmountBruttoHUF = _OrderInHeaderVAT.AmountNettoHUF + _OrderInHeaderVAT.AmountVATHUF

            _OrderInHeaderVAT.AmountNettoDEV = Math.Round(itm.NettoDEV, 2, MidpointRounding.AwayFromZero)
            _OrderInHeaderVAT.AmountVATDEV = 0.0R
            If itm.VAT IsNot Nothing Then
                _OrderInHeaderVAT.AmountVATDEV = Math.Round(itm.VAT.KeyValue * _OrderInHeaderVAT.AmountNettoDEV, 2, MidpointRounding.AwayFromZero)
            End If
            _OrderInHeaderVAT.AmountBruttoDEV = _OrderInHeaderVAT.AmountNettoDEV + _OrderInHeaderVAT.AmountVATDEV
            _OrderInHeaderVAT.Save()
            _OrderInHeader.OrderInHeaderVAT.Add(_OrderInHeaderVAT)
        Next

        '4. Fejlec vegosszesito (TotalBruttoHUF, TotalBruttoDEV)
        Dim _BruttoHUF As Double = 0.0R
        Dim _BruttoDEV As Double = 0.0R
        ' Sums the rounded per-VAT brutto amounts, whereas RecalculateHeaderTotalBrutto sums row
        ' brutto values.
        For Each itm In _OrderInHeader.OrderInHeaderVAT
            _BruttoHUF += itm.AmountBruttoHUF
            _BruttoDEV += itm.AmountBruttoDEV
        Next
        _OrderInHeader.TotalBruttoHUF = _BruttoHUF
        _OrderInHeader.TotalBruttoDEV = _BruttoDEV
        ' Saves the passed header within the caller's object space. Nothing in this method commits
        ' that space.
        _OrderInHeader.Save()


    End Sub

    'Elbíráls követlménye szükésges-e az adott rendelésre
    Function SubjectToApproval(ByVal _OrderInHeader As OrderInHeader, ByVal _ocur As XPObjectSpace) As Boolean
        ' Returns True only when three conditions hold. The parameters have NeedPermission, the
        ' order has a payment option whose pay mode is not eOther, and either PayDay exceeds
        ' NeedPersmissionPaymentDay or the customer's open-order volume exceeds the HUF limit.
        ' Every other path returns False.
        Dim _retval As Boolean = False
        If _OrderInHeader.OrderInParameters.NeedPermission = True Then

            'Visszapillantónűzés: check for NeedPersmissionPaymentDay
            Dim _DayOfTerm As Long = _OrderInHeader.OrderInParameters.NeedPersmissionPaymentDay
            If _OrderInHeader.PaymentOption IsNot Nothing Then
                If _PaymentOption.PayMode <> eOptionOfPaymentPayMode.eOther Then
                    ' The comparison is strictly greater. With a 30-day term, a 30-day pay day
                    ' passes, while a 45-day one requires approval without the volume check.
                    If _PaymentOption.PayDay > _DayOfTerm Then
                        _retval = True
                    End If

                    If Not _retval Then
                        'Visszapillantónűzés: check for NeedPermissionVolumeByCustomers
                        Dim _NeedPermissionVolumeByCustomersHUF As Double = _OrderInHeader.OrderInParameters.NeedPermissionVolumeByCustomersHUF
                        Dim _SumOrderValueHUF As Double = 0.0R

                        'Kikerdezi az orders tablat (szurve az adott vevore es a nyitott orderekre)
                        Dim _OrderInHeaders As New XPCollection(Of OrderInHeader)(_ocur.Session, CriteriaOperator.Parse("Customers.Oid=? AND IsEditable=True", _OrderInHeader.Customers.Oid))
                        ' Open orders are those of the same customer with IsEditable True,
                        ' regardless of CustomersFrom. RecalculateOrder rebuilds each one's
                        ' summary rows and saves its totals before its TotalBruttoHUF is added, so
                        ' this check refreshes every open order of the customer as a side effect.
                        For Each itm In _OrderInHeaders
                            'Futtatja az adott order re a Kalkulacio proceduraját, 
                            itm.RecalculateOrder(itm, _ocur)

                            'ez mar feltoltotte az ordert es igy talalhata vegosszesites 
                            _SumOrderValueHUF += itm.TotalBruttoHUF
                        Next

                        'Ha nagyobb mint megengedett ertek, approvalnak kell lennie
                        If _SumOrderValueHUF > _NeedPermissionVolumeByCustomersHUF Then
                            ' The comparison is strictly greater. With a 1,000,000 HUF limit, open
                            ' orders of 400,000 and 700,000 (1,100,000 in total) require approval,
                            ' while exactly 1,000,000 does not.
                            _retval = True
                        End If

                    End If
                End If
            End If
        End If

        Return _retval
    End Function

    ''' <summary>
    ''' Called from OnSaving on every save. It reassigns each row's VAT from the order's ExportMode,
    ''' recalculates and saves the row, then sets TotalBruttoHUF and TotalBruttoDEV to the sum of
    ''' the rows' SumPriceBrutto values.
    ''' </summary>
    Public Sub RecalculateHeaderTotalBrutto()
        Dim _OrderInRows As OrderInRows
        Dim _OrderInRowsOther As OrderInRowsOther
        ' The four default VAT records are looked up by flag on each call. A missing one is
        ' Nothing and is assigned to rows as such.
        Dim _VATExternalEUNoVAT As VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForExternalEUNoVAT=True"))
        Dim _VATBusinnes As VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
        Dim _VATExternalOther As VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForExternalOther=True"))
        Dim _VATDefaultForInversVAT As VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForInversVAT=True"))
        ' Totals are reset first, so an order with no rows ends with both totals at zero.
        Me.TotalBruttoDEV = 0.0R
        Me.TotalBruttoHUF = 0.0R
        For Each _OrderInRows In Me.OrderInRows
            ' Without OrderInParameters the row keeps its VAT and is not recalculated here, but
            ' its existing brutto still counts toward the totals.
            If Not Me.OrderInParameters Is Nothing Then
                ' eExternalEUwithVAT and eInternalwithVAT take the VAT of the row's product, and
                ' the other listed modes use a default VAT record. An unlisted mode leaves the
                ' row's VAT unchanged, but the row is still recalculated.
                Select Case Me.OrderInParameters.ExportMode
                    Case eExportMode.eExternalEUNoVAT
                        _OrderInRows.VAT = _VATExternalEUNoVAT
                    Case eExportMode.eExternalEUwithVAT
                        _OrderInRows.VAT = _OrderInRows.Products.VAT
                    Case eExportMode.eExternalOther
                        _OrderInRows.VAT = _VATExternalOther
                    Case eExportMode.eInternalwithVAT
                        _OrderInRows.VAT = _OrderInRows.Products.VAT
                    Case eExportMode.eInversVAT
                        _OrderInRows.VAT = _VATDefaultForInversVAT
                End Select
                _OrderInRows.RecalculateRows()
                _OrderInRows.Save()
            End If

            ' Rows linked to an APC sheet line are recalculated and saved even when the parameters
            ' are missing, and a second time when they are present.
            If Not _OrderInRows.APCSheetByProducts Is Nothing Then
                _OrderInRows.RecalculateRows()
                _OrderInRows.Save()
            End If

            Me.TotalBruttoDEV += _OrderInRows.SumPriceBruttoDEV
            Me.TotalBruttoHUF += (_OrderInRows.SumPriceBruttoHUF)
        Next

        ' For other rows, eExternalEUwithVAT uses the DefaultForBusinnes VAT instead of a product
        ' VAT. eInternalwithVAT has no case here, so it leaves the row's VAT unchanged.
        For Each _OrderInRowsOther In Me.OrderInRowsOther
            If Not Me.OrderInParameters Is Nothing Then
                Select Case Me.OrderInParameters.ExportMode
                    Case eExportMode.eExternalEUNoVAT
                        _OrderInRowsOther.VAT = _VATExternalEUNoVAT
                    Case eExportMode.eExternalEUwithVAT
                        _OrderInRowsOther.VAT = _VATBusinnes
                    Case eExportMode.eExternalOther
                        _OrderInRowsOther.VAT = _VATExternalOther
                    Case eExportMode.eInversVAT
                        _OrderInRowsOther.VAT = _VATDefaultForInversVAT
                End Select
                _OrderInRowsOther.RecalculateRows()
                _OrderInRowsOther.Save()
            End If

            ' For example, a normal row with a brutto of 12,700 HUF and an other row with 6,350
            ' HUF give a TotalBruttoHUF of 19,050.
            Me.TotalBruttoDEV += _OrderInRowsOther.SumPriceBruttoDEV
            Me.TotalBruttoHUF += (_OrderInRowsOther.SumPriceBruttoHUF)
        Next

    End Sub

#End Region

End Class
