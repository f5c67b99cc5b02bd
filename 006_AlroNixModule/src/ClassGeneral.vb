' Defines three non-persistent XPO objects that serve as parameter holders for popup detail views:
' an invoice-creation popup, a delivery-note-from-storage-out popup and a delivery-note view. Each
' object lives only in its session; the values a user enters are read by the caller once the popup
' is confirmed. Conditional Appearance attributes hide or disable fields from the current values,
' and Validation rules require fields only for certain strategies or payment modes. Property
' setters cascade values: a payment option or execution date recomputes the payment date and the
' currency rate, and a storage move type fills in its storage. Every cascade is skipped while the
' session loads or saves objects.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Xml.Serialization
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Persistent.ValueConverters
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Invoice popup. Its Appearance rules keep the detail view in step with InvoiceStrategy, the
''' currency and the payment mode. For example, any strategy in the eInvoice family hides the
''' storage, shipment and transport fields. The eInvoiceAdvance strategy also locks the date and
''' payment fields. A currency whose ShortName is HUF hides CurrencyRate and PriceMode.
''' </summary>
<DefaultClassOptions>
<NonPersistent()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<Appearance("ORI_Invoice_Popup - AlertMessage", AppearanceItemType:="ViewItem", Criteria:="AlertMessage=''", TargetItems:="AlertMessage", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<Appearance("ORI_Invoice_Popup - InvoiceStrategy in ('eInvoice','eInvoiceAdvanceAsk','eInvoiceAdvance')", AppearanceItemType:="ViewItem", Criteria:="InvoiceStrategy in ('eInvoice','eInvoiceAdvanceAsk','eInvoiceAdvance','eInvoiceFinal')", TargetItems:="TransportAddress;Storage;StorageMoveType;DeliveryNoteOutType;IsAPCSheet;InvoiceStrategy;ShipmentOption", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<Appearance("ORI_Invoice_Popup - InvoiceStrategy='eInvoiceAdvanceAsk'", AppearanceItemType:="ViewItem", Criteria:="InvoiceStrategy in ('eInvoiceAdvanceAsk')", TargetItems:="IsLiquidAssets;LiquidAssets;IsFinalInvoice", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<Appearance("ORI_Invoice_Popup - InvoiceStrategy='eInvoiceAdvance'", AppearanceItemType:="ViewItem", Criteria:="InvoiceStrategy in ('eInvoiceAdvance')", TargetItems:="InvoiceStrategy;ShipmentOption;Storage;StorageMoveType;DeliveryNoteOutType;QualityOption;TransportAddress;LiquidAssets;IsLiquidAssets;IsFinalInvoice;PriceMode;IsAPCSheet", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<Appearance("ORI_Invoice_Popup - InvoiceStrategy='eInvoiceAdvance' - Enable", AppearanceItemType:="ViewItem", Criteria:="InvoiceStrategy in ('eInvoiceAdvance')", TargetItems:="DateExecution,PaymentOption;BankInformation;DatePayment;DateCreated", Context:="DetailView", Enabled:=False)>
<Appearance("ORI_Invoice_Popup - CurrencyName='HUF'", AppearanceItemType:="ViewItem", Criteria:="CurrencyName.ShortName='HUF'", TargetItems:="CurrencyRate;PriceMode", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<Appearance("ORI_Invoice_Popup - PaymentOption.PayMode != 'InCash'", AppearanceItemType:="ViewItem", Criteria:="PaymentOption.PayMode != 'InCash'", TargetItems:="IsLiquidAssets;LiquidAssets", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<Appearance("ORI_Invoice_Popup - PaymentOption.PayMode != 'InTransfer'", AppearanceItemType:="ViewItem", Criteria:="PaymentOption.PayMode != 'InTransfer'", TargetItems:="BankInformation", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<Appearance("ORI_Invoice_Popup - IsLiquidAssets", AppearanceItemType:="ViewItem", Criteria:="IsLiquidAssets != True", TargetItems:="LiquidAssets", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<Appearance("ORI_Invoice_Popup - IsAPCSheet", AppearanceItemType:="ViewItem", Criteria:="IsAPCSheet = True", TargetItems:="DatePayment;PaymentOption", Context:="DetailView", Enabled:=False)>
<Appearance("ORI_Invoice_Popup - InvoiceAdvance", AppearanceItemType:="ViewItem", Criteria:="InvoiceStrategy <> 8", TargetItems:="InvoiceAdvance", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
Public Class ORI_Invoice_Popup
    Inherits BaseObject

    ''' <summary>
    ''' The constructor runs both for new objects and for loaded ones, so it only zeroes the rate
    ''' field directly without raising change notifications. Defaults for new objects belong in
    ''' AfterConstruction.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        _CurrencyRate = 0.0
    End Sub
    ''' <summary>
    ''' XPO calls this only for newly created objects. It sets the flags off, the rate to 1 and the
    ''' alert to an empty string, which hides AlertMessage through its Appearance rule. A rate of 1
    ''' fails the 1.01 minimum on save for any non-HUF currency, so a foreign-currency invoice
    ''' cannot be saved until a real rate is looked up or typed in.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.IsFinalInvoice = False
        Me.IsLiquidAssets = False
        Me.IsAPCSheet = False
        Me.CurrencyRate = 1
        Me.AlertMessage = ""
    End Sub
    '' AlertMessage

    Private _AlertMessage As String
    ''' <summary>
    ''' Unlimited-length text. Its Appearance rule shows it only while it is non-empty, so a caller
    ''' sets it to show a warning in the popup.
    ''' </summary>
    <Size(-1)>
    Public Property AlertMessage As String
        Get
            Return _AlertMessage
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("AlertMessage", _AlertMessage, value)
        End Set
    End Property

    ''' <summary>
    ''' Drives most of the Appearance and conditional Validation rules on this class. Those rules
    ''' compare it by enum member name in their criteria strings, so renaming an eInvoiceStrategy
    ''' member silently disables the matching rules.
    ''' </summary>
    Private _InvoiceStrategy As eInvoiceStrategy
    Public Property InvoiceStrategy As eInvoiceStrategy
        Get
            Return _InvoiceStrategy
        End Get
        Set(ByVal value As eInvoiceStrategy)
            SetPropertyValue(Of eInvoiceStrategy)("InvoiceStrategy", _InvoiceStrategy, value)
        End Set
    End Property

    Private _InvoiceType As InvoiceType
    ''' <summary>
    ''' Always required on save. The lookup lists only invoice types of the popup's own
    ''' CustomersFrom whose InvoiceTypeBase is in the listed set, so CustomersFrom should be set
    ''' before the view opens.
    ''' </summary>
    <RuleRequiredField("ORI_Invoice_Popup - InvoiceType", DefaultContexts.Save)>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom' and InvoiceTypeBase in (2,3)")>
    Public Property InvoiceType As InvoiceType
        Get
            Return _InvoiceType
        End Get
        Set(ByVal value As InvoiceType)
            SetPropertyValue(Of InvoiceType)("InvoiceType", _InvoiceType, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' Used as the base date for the payment date when the chosen PaymentOption uses eDateCreated
    ''' mode. Its setter does not recompute anything, so changing it later leaves DatePayment as it
    ''' was.
    ''' </summary>
    Private _DateCreated As DateTime
    Public Property DateCreated As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateCreated", _DateCreated, value)


        End Set
    End Property


    Private _DateExecution As DateTime
    ''' <summary>
    ''' ImmediatePostData posts each edit at once, so the setter's recomputation of DatePayment and
    ''' CurrencyRate shows up in the view while the user is still editing.
    ''' </summary>
    <ImmediatePostData()>
    Public Property DateExecution As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
            ' When the payment option counts from the execution date, the payment date is that
            ' date plus PayDay. For example, a PayDay of 8 yields a payment date eight days after
            ' execution. The guard keeps this from firing while objects load or save.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Not PaymentOption Is Nothing Then
                If PaymentOption.DatePaymentMode = eDatePaymentMode.eDateExecution Then
                    Me.DatePayment = Me.DateExecution.AddDays(PaymentOption.PayDay)
                End If
            End If
            '*** DatePayment automize : If(DateExecution.Value Is Nothing, [DatePayment] = Null, [GenDocDatePayment])


            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Me.DateExecution = DateTime.MinValue Then
                ' Clearing the execution date to MinValue also clears the payment date. This check
                ' runs after the PayDay step above, so it overrides the value that step just
                ' produced.
                Me.DatePayment = DateTime.MinValue
            End If

            ' Only the newest MNB rate dated on or before the execution date is examined and
            ' copied into CurrencyRate. If no rate exists, CurrencyRate keeps its current value.
            ' HUF needs no lookup.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving AndAlso Not Me.CurrencyName Is Nothing Then
                If Not Me.CurrencyName.ShortName = "HUF" Then
                    ' Holds the candidate rates for the chosen currency, restricted to rows
                    ' flagged IsMNB whose DateValid day is on or before the new execution day.
                    Dim _Osszes As XPCollection(Of CurrencyRate)
                    _Osszes = New XPCollection(Of CurrencyRate)(Session, CriteriaOperator.Parse("CurrencyName=? and IsMNB=True and GetDate(DateValid)<=?", Me.CurrencyName, value.Date))
                    ' Descending order by DateValid places the most recent qualifying rate first.
                    ' The loop below reads only that first element.
                    _Osszes.Sorting.Add(New SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))
                    ' With no matching rate the block does nothing, and CurrencyRate keeps its
                    ' previous value. That value may be the default of 1, which then fails the
                    ' save rule for non-HUF currencies.
                    If _Osszes.Count > 0 Then
                        For Each _CR As CurrencyRate In _Osszes
                            ' The query already limits rows to dates on or before the execution
                            ' day, so the first row normally takes this branch. Either branch ends
                            ' the loop after a single element.
                            If _CR.DateValid.Date <= Me._DateExecution.Date Then
                                Me.CurrencyRate = _CR.RateAverage
                                Exit For
                            Else
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If


        End Set
    End Property

    ''' <summary>
    ''' Required on save. It is usually filled by the PaymentOption and DateExecution setters rather
    ''' than typed in, and it is locked in the view when IsAPCSheet is set.
    ''' </summary>
    Private _DatePayment As DateTime
    <RuleRequiredField("ORI_Invoice_Popup - DatePayment", DefaultContexts.Save)>
    Public Property DatePayment As DateTime
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DatePayment", _DatePayment, value)

        End Set
    End Property

    Private _Description As String
    <Size(SizeAttribute.Unlimited)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Private _Description_Header As String
    <Size(SizeAttribute.Unlimited)>
    Public Property Description_Header As String
        Get
            Return _Description_Header
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description_Header", _Description_Header, value)
        End Set
    End Property

    Private _PaymentOption As PaymentOption

    ''' <summary>
    ''' Required on save. ImmediatePostData makes the setter's date cascade and the PayMode-based
    ''' Appearance rules react immediately.
    ''' </summary>
    <ImmediatePostData(), RuleRequiredField("ORI_Invoice_Popup - PaymentOption", DefaultContexts.Save)>
    Public Property PaymentOption As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)

            ' The setter runs two steps in order. First it derives DatePayment from PayDay. Then,
            ' for cash payments, it overwrites both dates with the database server time.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then

                '*** DatePayment automize : 
                If Me.DateExecution > #1/1/1900# And Not PaymentOption Is Nothing Then
                    ' An APC sheet keeps its own payment date, so the automatic calculation is
                    ' skipped. The threshold test on DateExecution above prevents a payment date
                    ' from being derived from an unset (MinValue) execution date.
                    If IsAPCSheet = False Then
                        If value.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                            Me.DatePayment = Me.DateCreated.AddDays(PaymentOption.PayDay)
                        Else
                            Me.DatePayment = Me.DateExecution.AddDays(PaymentOption.PayDay)
                        End If
                    End If
                End If

                ' Setting the option to Nothing skips this step and leaves the dates as they were.
                If Not value Is Nothing Then
                    If value.PayMode = ePayMode.InCash Then
                        ' Assigning DateExecution runs its setter, which may set DatePayment from
                        ' PayDay and look up a currency rate. The next line then overwrites
                        ' DatePayment, so a cash payment always ends with both dates equal to the
                        ' server time.
                        Me.DateExecution = GeneralFunction.GetSQLTime(Session)
                        Me.DatePayment = GeneralFunction.GetSQLTime(Session)
                    End If
                End If
            End If

        End Set
    End Property

    Private _ShipmentOption As ShipmentOption
    ''' <summary>
    ''' Required only for the strategies in the TargetCriteria list. For every other strategy the
    ''' field may stay empty.
    ''' </summary>
    <RuleRequiredField("ORI_Invoice_Popup - ShipmentOption", DefaultContexts.Save, TargetCriteria:="InvoiceStrategy in ('eDeliveryNoteOutAndInvoice','eStorageOutAndDeliveryNoteOut','eStorageOutAndDeliveryNoteOutAndInvoice','eDeliveryNoteOut')")>
    Public Property ShipmentOption As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue(Of ShipmentOption)("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    ''' <summary>
    ''' ImmediatePostData refreshes the HUF Appearance rule and the CurrencyRate range rule as soon
    ''' as the currency changes. The rate itself is looked up only in the DateExecution setter, so
    ''' changing the currency alone does not reload it.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _CurrencyRate As Double
    ''' <summary>
    ''' Must be at least 1.01 on save unless the currency is HUF, which rejects the default of 1 for
    ''' foreign currencies.
    ''' </summary>
    <RuleRange("ORI_Invoice_Popup - CurrencyRate", DefaultContexts.Save, 1.01, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName <> 'HUF'")>
    Public Property CurrencyRate As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property

    Private _BankInformation As BankInformation
    ''' <summary>
    ''' Required only for transfer payments outside the eInvoiceAdvance strategy. This matches the
    ''' Appearance rule that shows the field only for InTransfer. The lookup is limited by the
    ''' popup's CustomersFrom.
    ''' </summary>
    <DataSourceCriteria("LiquidAssests.CustomerFrom = '@This.CustomersFrom'"), RuleRequiredField("ORI_Invoice_Popup - BankInformation", DefaultContexts.Save, TargetCriteria:="PaymentOption.PayMode in ('InTransfer') and InvoiceStrategy !='eInvoiceAdvance'")>
    Public Property BankInformation As BankInformation
        Get
            Return _BankInformation
        End Get
        Set(ByVal value As BankInformation)
            SetPropertyValue(Of BankInformation)("BankInformation", _BankInformation, value)
        End Set
    End Property

    Private _Storage As Storage
    Public Property Storage As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue(Of Storage)("Storage", _Storage, value)
        End Set
    End Property

    Private _StorageMoveType As StorageMoveType
    ''' <summary>
    ''' The lookup offers only move types with MoveType 0. The field is required for the two
    ''' strategies that include a storage-out step.
    ''' </summary>
    <ImmediatePostData(), DataSourceCriteria("MoveType = 0"), RuleRequiredField("ORI_Invoice_Popup - StorageMoveType", DefaultContexts.Save, TargetCriteria:="InvoiceStrategy in ('eStorageOutAndDeliveryNoteOut','eStorageOutAndDeliveryNoteOutAndInvoice')")>
    Public Property StorageMoveType As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(ByVal value As StorageMoveType)
            SetPropertyValue(Of StorageMoveType)("StorageMoveType", _StorageMoveType, value)
            ' Picking a move type copies its Storage into this popup, overwriting any storage
            ' chosen before. Clearing the move type keeps the current storage.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not value Is Nothing Then
                    Me.Storage = value.Storage
                End If
            End If
        End Set
    End Property

    Private _DeliveryNoteOutType As DeliveryNoteOutType
    ''' <summary>
    ''' Required for the same storage-out strategies as above, plus eDeliveryNoteOut.
    ''' </summary>
    <RuleRequiredField("ORI_Invoice_Popup - DeliveryNoteOutType", DefaultContexts.Save, TargetCriteria:="InvoiceStrategy in ('eStorageOutAndDeliveryNoteOut','eStorageOutAndDeliveryNoteOutAndInvoice','eDeliveryNoteOut')")>
    Public Property DeliveryNoteOutType As DeliveryNoteOutType
        Get
            Return _DeliveryNoteOutType
        End Get
        Set(ByVal value As DeliveryNoteOutType)
            SetPropertyValue(Of DeliveryNoteOutType)("DeliveryNoteOutType", _DeliveryNoteOutType, value)
        End Set
    End Property

    Private _QualityOption As QualityOption
    Public Property QualityOption As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property

    Private _TransportAddress As DevExpress.Persistent.BaseImpl.Address
    ''' <summary>
    ''' Required only for strategies that produce an outgoing delivery note, the same list as
    ''' DeliveryNoteOutType.
    ''' </summary>
    <RuleRequiredField("ORI_Invoice_Popup.TransportAddress", DefaultContexts.Save, TargetCriteria:="InvoiceStrategy in ('eStorageOutAndDeliveryNoteOut','eStorageOutAndDeliveryNoteOutAndInvoice','eDeliveryNoteOut')")>
    Public Property TransportAddress As DevExpress.Persistent.BaseImpl.Address
        Get
            Return _TransportAddress
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.Address)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.Address)("TransportAddress", _TransportAddress, value)
        End Set
    End Property


    Private _LiquidAssets As LiquidAssets
    ''' <summary>
    ''' The lookup is limited to cash desks of the popup's currency whose LiquidAssetsType is one of
    ''' the two listed values. It is shown only for cash payments when IsLiquidAssets is set.
    ''' </summary>
    <DataSourceCriteria("CurrencyName='@This.CurrencyName' and LiquidAssetsType in ('NormalCheckout','CurrencyCheckout')")>
    Public Property LiquidAssets As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue(Of LiquidAssets)("LiquidAssets", _LiquidAssets, value)
        End Set
    End Property


    Private _IsLiquidAssets As Boolean
    ''' <summary>
    ''' ImmediatePostData lets the Appearance rule show or hide LiquidAssets right after the box is
    ''' toggled.
    ''' </summary>
    <ImmediatePostData()>
    Public Property IsLiquidAssets As Boolean
        Get
            Return _IsLiquidAssets
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsLiquidAssets", _IsLiquidAssets, value)
        End Set
    End Property

    Private _IsFinalInvoice As Boolean
    ''' <summary>
    ''' Posted immediately so that dependent view state refreshes at once. It is hidden for the
    ''' eInvoiceAdvanceAsk and eInvoiceAdvance strategies.
    ''' </summary>
    <ImmediatePostData()>
    Public Property IsFinalInvoice As Boolean
        Get
            Return _IsFinalInvoice
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsFinalInvoice", _IsFinalInvoice, value)
        End Set
    End Property

    Private _PriceMode As ePriceMode
    Public Property PriceMode As ePriceMode
        Get
            Return _PriceMode
        End Get
        Set(ByVal value As ePriceMode)
            SetPropertyValue(Of ePriceMode)("PriceMode", _PriceMode, value)
        End Set
    End Property

    ''' <summary>
    ''' When True, the PaymentOption setter leaves DatePayment alone, and the Appearance rules lock
    ''' both DatePayment and PaymentOption.
    ''' </summary>
    Private _IsAPCSheet As Boolean
    Public Property IsAPCSheet As Boolean
        Get
            Return _IsAPCSheet
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsAPCSheet", _IsAPCSheet, value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only list of advance and earnest-of-tender invoices that are still available to settle.
    ''' It is rebuilt on every read, so each access queries the database once per header plus once
    ''' per row.
    ''' </summary>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property InvoiceAdvance As XPCollection(Of InvoiceHeader)
        Get
            ' ONLY ADVICE

            Dim _result As XPCollection(Of InvoiceHeader) = New XPCollection(Of InvoiceHeader)(Me.Session, CriteriaOperator.Parse("1=2"))
            ' Loop variables. The header being checked, its rows, and the row found to reference
            ' one of them.
            Dim _Hevato As InvoiceHeader
            Dim _RowsAdvance As InvoiceRows
            Dim _Rows As InvoiceRows
            ' Candidates are finalized headers, meaning not editable and carrying a document
            ' number, of an advance-type base for the popup's Customers and CustomersFrom.
            Dim _Osszesito As XPCollection(Of InvoiceHeader) = New XPCollection(Of InvoiceHeader)(Me.Session, CriteriaOperator.Parse("IsEditable=False and DocumentNumber !='' and InvoiceType.InvoiceTypeBase in ('eEarnestofTender','eAdvancePayment') and Customers=? and CustomersFrom=?", Me.Customers, Me.CustomersFrom))
            Dim _Van As Boolean

            ' The collection above was created with an always-false criterion, so it starts empty
            ' but stays tied to this session. Headers are added to it by hand here.
            For Each _Hevato In _Osszesito
                ' A header counts as still open until one of its rows is found to be used
                ' elsewhere.
                _Van = True
                For Each _RowsAdvance In _Hevato.InvoiceRows
                    ' Looks for a live row, one that is neither deleted nor in a storno header and
                    ' sits in a finalized header, whose InvoiceRowsAdvance points to this advance
                    ' row.
                    _Rows = Me.Session.FindObject(Of InvoiceRows)(CriteriaOperator.Parse("InvoiceHeader.IsStorno=False and InvoiceRowsAdvance.Oid=? and isnull(InvoiceHeader.GCRecord)=True and IsNull(GCRecord)=True and InvoiceHeader.DocumentNumber !='' and InvoiceHeader.IsEditable=False", _RowsAdvance.Oid))
                    If Not _Rows Is Nothing Then
                        ' A single referencing row that is not deleted marks the whole header as
                        ' already used, and the remaining rows are not checked.
                        If Not _Rows.IsDeleted Then _Van = False : Exit For
                    End If
                Next

                ' Only headers with no referencing row reach the result. For example, an advance
                ' with two rows, one of them already drawn into a final invoice, is left out.
                If _Van = True Then
                    _result.Add(_Hevato)
                End If
            Next
            ' The empty criterion does not filter out the headers added by hand, so the caller
            ' receives exactly the headers kept by the loop.
            Return _result
        End Get
    End Property

End Class


''' <summary>
''' Popup parameters for creating an outgoing delivery note from storage-out rows. It has no
''' validation or Appearance rules, so every field may be left empty.
''' </summary>
<DefaultClassOptions()>
<NonPersistent()>
<CreatableItem(False)>
<NavigationItem(False)>
Public Class DeliveryNoteOutfromStorageOutrowsInRowsPopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' There are no defaults, so every reference starts as Nothing.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    Private _DeliveryNoteOutType As DeliveryNoteOutType
    Public Property DeliveryNoteOutType As DeliveryNoteOutType
        Get
            Return _DeliveryNoteOutType
        End Get
        Set(ByVal value As DeliveryNoteOutType)
            SetPropertyValue(Of DeliveryNoteOutType)("DeliveryNoteOutType", _DeliveryNoteOutType, value)

            ' Choosing a delivery-note type copies that type's currency into the popup, replacing
            ' any earlier choice. A Nothing value keeps the current currency.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not value Is Nothing Then
                    Me.CurrencyName = value.CurrencyName
                End If
            End If

        End Set
    End Property

    Private _Customers As Customers
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _ShipmentOption As ShipmentOption
    Public Property ShipmentOption As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue(Of ShipmentOption)("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Private _QualityOption As QualityOption
    Public Property QualityOption As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _Note As String
    <Size(-1)>
    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property

    Private _TransportAddress As DevExpress.Persistent.BaseImpl.Address
    Public Property TransportAddress As DevExpress.Persistent.BaseImpl.Address
        Get
            Return _TransportAddress
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.Address)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.Address)("TransportAddress", _TransportAddress, value)
        End Set
    End Property


End Class

''' <summary>
''' Parameter object for a delivery-note dialog. The Appearance rules with criterion 1=1 always hide
''' StorageNeed and Storage. The other rules hide StorageMoveType and DeliveryNoteOutType while
''' their matching flags are False. A caller therefore sets those flags to reveal the optional
''' sections.
''' </summary>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent()>
<Appearance("DeliveryNoteView - StorageNeed Disable", AppearanceItemType.ViewItem, "1=1", TargetItems:="StorageNeed", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteView - Storage Hide", AppearanceItemType.ViewItem, "1=1", TargetItems:="Storage", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteView - Storage Disable", AppearanceItemType.ViewItem, "StorageNeed=False", TargetItems:="Storage", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteView - StorageMoveType Disable", AppearanceItemType.ViewItem, "StorageNeed=False", TargetItems:="StorageMoveType", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteView - DeliveryNoteOutType Disable", AppearanceItemType.ViewItem, "DeliveryNoteOutTypeNeed=False", TargetItems:="DeliveryNoteOutType", Visibility:=ViewItemVisibility.Hide)>
Public Class DeliveryNoteView
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Both flags start False, so the storage move type and delivery-note type fields are hidden
    ''' until a caller turns them on.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        StorageNeed = False
        DeliveryNoteOutTypeNeed = False
    End Sub

    Private _TransportAddress As DevExpress.Persistent.BaseImpl.Address
    <RuleRequiredField("DeliveryNoteView.TransportAddress", DefaultContexts.Save)>
    Public Property TransportAddress As DevExpress.Persistent.BaseImpl.Address
        Get
            Return _TransportAddress
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.Address)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.Address)("TransportAddress", _TransportAddress, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("DeliveryNoteView.CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    <RuleRequiredField("DeliveryNoteView.Customers", DefaultContexts.Save)>
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _DateExecution As DateTime
    <RuleRequiredField("DeliveryNoteView.DateExecution", DefaultContexts.Save)>
    Public Property DateExecution As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _ShipmentOption As ShipmentOption
    Public Property ShipmentOption As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue(Of ShipmentOption)("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Private _QualityOption As QualityOption
    Public Property QualityOption As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    <RuleRequiredField("DeliveryNoteView.CurrencyName", DefaultContexts.Save)>
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _Note As String
    <Size(-1)>
    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property

    Private _Storage As Storage
    Public Property Storage As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue(Of Storage)("Storage", _Storage, value)
        End Set
    End Property

    Private _StorageMoveType As StorageMoveType
    ''' <summary>
    ''' ImmediatePostData lets the setter's Storage copy take effect right away. The lookup offers
    ''' only move types with MoveType 0, the same filter the invoice popup uses.
    ''' </summary>
    <ImmediatePostData(), DataSourceCriteria("MoveType = 0")>
    Public Property StorageMoveType As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(ByVal value As StorageMoveType)
            SetPropertyValue(Of StorageMoveType)("StorageMoveType", _StorageMoveType, value)
            ' Copies the move type's Storage into this object unless objects are loading or
            ' saving. Storage is always hidden in the view, so this copy is its only visible
            ' source.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not value Is Nothing Then
                    Me.Storage = value.Storage
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Controls only the visibility of StorageMoveType. It is not used as a validation condition,
    ''' so the move type is never required.
    ''' </summary>
    Private _StorageNeed As Boolean
    Public Property StorageNeed As Boolean
        Get
            Return _StorageNeed
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("StorageNeed", _StorageNeed, value)
        End Set
    End Property

    Private _DeliveryNoteOutType As DeliveryNoteOutType
    Public Property DeliveryNoteOutType As DeliveryNoteOutType
        Get
            Return _DeliveryNoteOutType
        End Get
        Set(ByVal value As DeliveryNoteOutType)
            SetPropertyValue(Of DeliveryNoteOutType)("DeliveryNoteOutType", _DeliveryNoteOutType, value)
        End Set
    End Property

    ''' <summary>
    ''' Hides DeliveryNoteOutType while False. As with StorageNeed, the field stays optional even
    ''' when it is shown.
    ''' </summary>
    Private _DeliveryNoteOutTypeNeed As Boolean
    Public Property DeliveryNoteOutTypeNeed As Boolean
        Get
            Return _DeliveryNoteOutTypeNeed
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("DeliveryNoteOutTypeNeed", _DeliveryNoteOutTypeNeed, value)
        End Set
    End Property
End Class
