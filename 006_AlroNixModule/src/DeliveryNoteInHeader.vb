' Defines the persisted header of an incoming delivery note as an XPO business object, listed in
' the UI under BusinessTransactions. Two flags, IsEditable and IsStorno, drive the Appearance
' rules: they lock fields, hide the row-entry fields and switch the finalize, storno, save and
' delete actions on or off. A new header starts editable and not storno, with the HUF currency
' looked up in the session. On the first save it gets a document number from its type's number
' generator, plus a creation time and creating user. The payment date follows from DateExecution
' and the PaymentOption's pay-day offset, and the non-persistent row_ fields act as an entry form
' for one new row, prefilled from a chosen open order row or product. The read-only collections
' each run a fresh criteria query against the session to show rows linked through
' DeliveryNoteInRows.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model

''' <summary>
''' Several rules use the criteria 1=1, which is always true, so DocumentNumber, ObjectCreated,
''' UserCreated, DatePayment, IsStorno and IsEditable can never be edited by hand. IsEditable =
''' False locks the remaining fields and hides the row_ entry fields. The three row tabs stay hidden
''' until type, document number, customer and sender are all set. DocumentNumber is only filled in
''' OnSaving, so the tabs appear after the first save. Pairs such as the aFinalize and aStorno rules
''' use opposite criteria, so for any given state exactly one of each pair applies.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("BusinessTransactions")>
<DefaultProperty("DisplayName")>
<Appearance("DeliveryNoteInHeader - Disable IsStorno and IsEditable_DeliveryNoteIn", Criteria:="1=1", Enabled:=False, AppearanceItemType:="ViewItem", TargetItems:="IsStorno;IsEditable")>
<Appearance("DeliveryNoteInHeader - Disable all properties on DetailNoteInHeader when IsEditable = False", Criteria:="IsEditable = False", Enabled:=False, TargetItems:="DeliveryNoteInType;DocumentNumber;CustomersFrom;DateCreated;CurrencyName;CurrencyRate;IsEditable;IsStorno;ObjectCreated;UserCreated;IsControlled;IsStoraged")>
<Appearance("DeliveryNoteInHeader - Hide payment properties if DeliveryNoteInType.IsPrice = False", TargetItems:="PaymentOption;DatePayment;row_ListPriceDEV;row_ListPriceHUF;CurrencyName;CurrencyRate;row_DiscountPercent", Criteria:="DeliveryNoteInType.IsPrice=False", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Hide DeliveryNoteInHeader-CurrencyRate", TargetItems:="CurrencyRate", Criteria:="CurrencyName.ShortName='HUF'", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Hide _row_ListPriceDEV if CurrencyName is HUF", TargetItems:="row_ListPriceDEV", Criteria:="CurrencyName.ShortName='HUF' Or IsNull(DeliveryNoteInType)=True", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Hide _row_ListPriceHUF if CurrencyName is not HUF", TargetItems:="row_ListPriceHUF", Criteria:="(CurrencyName.ShortName<>'HUF' And IsNull(CurrencyName)=False) Or IsNull(DeliveryNoteInType)=True", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Disable aToTable_DeliveryNoteIn", TargetItems:="aTotable_DeliveryNoteIn", Criteria:="IsEditable = False", AppearanceItemType:="Action", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Disable aToTableD_DeliveryNoteIn", TargetItems:="aTotableD_DeliveryNoteIn", Criteria:="IsEditable = False", AppearanceItemType:="Action", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Disable aFinalize_DeliveryNoteIn", TargetItems:="aFinalize_DeliveryNoteIn;aFinalize_And_Storage_DeliveryNoteIn", Criteria:="IsEditable = False", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Enable aFinalize_DeliveryNoteIn", TargetItems:="aFinalize_DeliveryNoteIn", Criteria:="IsEditable = True", AppearanceItemType:="Action", Enabled:=True)>
<Appearance("DeliveryNoteInHeader - Disable aGenerateStorageIn_From_DeliveryNoteInRows", TargetItems:="aGenerateStorageIn_From_DeliveryNoteInRows", Criteria:="IsStorno = True", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable aStorno_DeliveryNoteIn", TargetItems:="aStorno_DeliveryNoteIn", Criteria:="IsStorno = True Or IsEditable = True", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Enable aStorno_DeliveryNoteIn", TargetItems:="aStorno_DeliveryNoteIn", Criteria:="IsStorno = False And IsEditable = False", AppearanceItemType:="Action", Enabled:=True)>
<Appearance("DeliveryNoteInHeader - Disable OpeneObject_DeliveryNoteIn", TargetItems:="OpenObject", Criteria:="IsEditable = False", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable Delete_DeliveryNoteIn", TargetItems:="Delete", Criteria:="IsEditable = False", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable Save_DeliveryNoteIn", TargetItems:="Save", Criteria:="IsEditable = False", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable SaveAndNew_DeliveryNoteIn", TargetItems:="SaveAndNew", Criteria:="IsEditable = False", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable SaveAndClose_DeliveryNoteIn", TargetItems:="SaveAndClose", Criteria:="IsEditable = False", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable ShowAllContexts_DeliveryNoteIn", TargetItems:="ShowAllContexts", Criteria:="IsEditable = False", AppearanceItemType:="Action", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable DeliveryNoteInHeader-CustomersFrom", TargetItems:="CustomersFrom", Criteria:="IsNull(CustomersFrom)=False", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable DeliveryNoteInHeader-DeliveryNoteInType", TargetItems:="DeliveryNoteInType", Criteria:="IsNull(DeliveryNoteInType)=False", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable DeliveryNoteInHeader-CurrencyName", TargetItems:="CurrencyName", Criteria:="IsNull(DocumentNumber)=False", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable DeliveryNoteInHeader-Customers", TargetItems:="Customers", Criteria:="IsNull(Customers)=False", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable DocumentNumber", TargetItems:="DocumentNumber", Criteria:="1=1", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Set line to red if IsStorno=True", AppearanceItemType:="ViewItem", TargetItems:="*", Context:="ListView", Criteria:="IsStorno=True", FontColor:="Red")>
<Appearance("DeliveryNoteInHeader - Disable ObjectCreated DeliveryNoteInHeader", TargetItems:="ObjectCreated", Criteria:="1=1", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Disable UserCreated DeliveryNoteInHeader", TargetItems:="UserCreated", Criteria:="1=1", Enabled:=False)>
<Appearance("DeliveryNoteInHeader - Hide Tab_DeliveryNoteInRows", TargetItems:="Tab_DeliveryNoteInRows", Criteria:="IsNull(DeliveryNoteInType) Or IsNull(DocumentNumber) Or IsNull(Customers) Or IsNull(CustomersFrom)", AppearanceItemType:="LayoutItem", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Hide Tab_StorageInRows", TargetItems:="Tab_StorageInRows", Criteria:="IsNull(DeliveryNoteInType) Or IsNull(DocumentNumber) Or IsNull(Customers) Or IsNull(CustomersFrom)", AppearanceItemType:="LayoutItem", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Hide Tab_StorageOutRowsInRows", TargetItems:="Tab_StorageOutRowsInRows", Criteria:="IsNull(DeliveryNoteInType) Or IsNull(DocumentNumber) Or IsNull(Customers) Or IsNull(CustomersFrom)", AppearanceItemType:="LayoutItem", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Hide all row_ properties, when IsEditable = False", AppearanceItemType.ViewItem, "IsEditable = False", TargetItems:="row_PacketNumber;row_CountryFrom;row_Weight;row_OrderOutRows;row_Products;row_QTT;row_ListPriceHUF;row_ListPriceDEV;row_DiscountPercent;row_NoteRows;row_WeightMode;", Visibility:=ViewItemVisibility.Hide)>
<Appearance("DeliveryNoteInHeader - Disable DatePayment", TargetItems:="DatePayment", Criteria:="1=1", Enabled:=False)>
Public Class DeliveryNoteInHeader
    Inherits BaseObject

    ''' <summary>
    ''' Runs for both new and loaded objects, so the backing fields are set directly and no change
    ''' notifications fire; for a loaded object, the stored values then replace these defaults.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        _IsEditable = True
        _IsStorno = False
    End Sub

    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, so these defaults never
    ''' overwrite data read from the database.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        IsEditable = True
        IsStorno = False
        IsControlled = False
        IsStoraged = False
        ' FindObject returns Nothing when no currency with ShortName HUF exists, and CurrencyName
        ' then stays empty until the user picks one.
        CurrencyName = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' In VB, comparing a Nothing string with "" gives True, so both an unset and an empty
        ' number trigger generation. The backing field is written directly, which raises no
        ' property-changed event. The call dereferences DeliveryNoteInType, which the Save-context
        ' required-field rule on that property covers.
        If _DocumentNumber = "" Then _DocumentNumber = DeliveryNoteInType.NumberGenerator.GetNewNumber(DeliveryNoteInType.NumberGenerator, "", "")
        ' IsNewObject is true only until the first commit, so the creation stamp and creator are
        ' written once and kept on later saves.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current security user's key is resolved to a User object in this object's own
            ' Session, so the reference belongs to the same unit of work as the header.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If
    End Sub

    ''' <summary>
    ''' ImmediatePostData posts a change at once, so rules that test DeliveryNoteInType.IsPrice
    ''' (payment fields, currency, prices) re-evaluate as soon as a type is picked. The field locks
    ''' once it is set.
    ''' </summary>
    Private _DeliveryNoteInType As DeliveryNoteInType
    <ImmediatePostData()>
    <RuleRequiredField("DeliveryNoteInHeader.DeliveryNoteInType", DefaultContexts.Save)>
    Public Property DeliveryNoteInType() As DeliveryNoteInType
        Get
            Return _DeliveryNoteInType
        End Get
        Set(ByVal value As DeliveryNoteInType)
            SetPropertyValue("DeliveryNoteInType", _DeliveryNoteInType, value)
        End Set
    End Property

    ''' <summary>
    ''' Never editable in the UI; it is filled only in OnSaving. NonCloneable means a cloned header
    ''' starts without a number and gets a new one on its first save.
    ''' </summary>
    Private _DocumentNumber As String
    <NonCloneable()>
    Property DocumentNumber As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' Required only in the two finalize validation contexts, not on a plain save, so a draft can
    ''' be saved without it.
    ''' </summary>
    Private _DocumentNumberIn As String
    <NonCloneable()>
    <RuleRequiredField("DeliveryNoteInHeaderDocumentNumberIn-1", "aFinalize_DeliveryNoteIn_Contexts")>
    <RuleRequiredField("DeliveryNoteInHeaderDocumentNumberIn-2", "aFinalize_And_Storage_DeliveryNoteIn_Contexts")>
    Property DocumentNumberIn As String
        Get
            Return _DocumentNumberIn
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumberIn", _DocumentNumberIn, value)
        End Set
    End Property

    ''' <summary>
    ''' Used as the CustomersOrder filter of the OrderOutRows lookup; an Appearance rule disables
    ''' the field once it has a value.
    ''' </summary>
    Private _Customers As Customers
    <RuleRequiredField("DeliveryNoteInHeader.Customers", DefaultContexts.Save)>
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' Used as the CustomersFrom filter of the OrderOutRows lookup; once set, the field is
    ''' disabled, like Customers.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("DeliveryNoteInHeader.CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _DateCreated As Date
    Property DateCreated As Date
        Get
            Return _DateCreated
        End Get
        Set(value As Date)
            SetPropertyValue("DateCreated", _DateCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' ImmediatePostData makes the recalculated DatePayment show at once in the detail view.
    ''' </summary>
    Private _DateExecution As Date
    <ImmediatePostData()>
    Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
            ' Skipped while XPO loads or saves objects, so a stored DatePayment is not recomputed
            ' when the header is read back.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                If Not PaymentOption Is Nothing Then
                    ' Cleared first, so for the eDateCreated mode DatePayment stays at the Date
                    ' default rather than keeping a stale value.
                    DatePayment = Nothing
                    ' The eDateCreated branch is empty on purpose: that mode leaves the date
                    ' cleared from the line above. Any other mode adds PayDay, so PayDay 30 gives
                    ' DateExecution plus 30 days.
                    If PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                    Else
                        DatePayment = value.AddDays(PaymentOption.PayDay)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Always disabled by an Appearance rule; it is written only by the DateExecution and
    ''' PaymentOption setters.
    ''' </summary>
    Private _DatePayment As Date
    <ImmediatePostData()>
    Property DatePayment As Date
        Get
            Return _DatePayment
        End Get
        Set(value As Date)
            SetPropertyValue("DatePayment", _DatePayment, value)
        End Set
    End Property

    ''' <summary>
    ''' Mirrors the DateExecution setter, so the payment date is recomputed whichever of the two
    ''' values the user changes last.
    ''' </summary>
    Private _PaymentOption As PaymentOption
    <ImmediatePostData()>
    Public Property PaymentOption As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue("PaymentOption", _PaymentOption, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                ' For a Date, Nothing is its default value, so an unset DateExecution skips the
                ' calculation and leaves DatePayment unchanged. For example, mode eDateCreated
                ' clears the date, while another mode with PayDay 8 sets it to DateExecution plus
                ' 8 days.
                If Not DateExecution = Nothing And Not value Is Nothing Then
                    DatePayment = Nothing
                    If value.DatePaymentMode <> eDatePaymentMode.eDateCreated Then DatePayment = DateExecution.AddDays(value.PayDay)
                End If
            End If
        End Set
    End Property

    Private _ShipmentOption As ShipmentOption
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

    ''' <summary>
    ''' Required only when the note type has IsPrice set. It locks once DocumentNumber exists, which
    ''' is after the first save. ImmediatePostData lets the HUF and non-HUF visibility rules for
    ''' rate and prices switch as soon as the currency changes.
    ''' </summary>
    Private _CurrencyName As CurrencyName
    <ImmediatePostData()>
    <RuleRequiredField("DeliveryNoteInHeader.CurrencyName", DefaultContexts.Save, TargetCriteria:="DeliveryNoteInType.IsPrice=True")>
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    ''' <summary>
    ''' Must lie between 0.001 and 999999999, but only for priced notes in a currency other than
    ''' HUF. For HUF the field is hidden and the range rule is not applied.
    ''' </summary>
    Private _CurrencyRate As Double
    <RuleRange("DeliveryNoteInHeader.CurrencyRate", DefaultContexts.Save, 0.001, 999999999, TargetCriteria:="CurrencyName.ShortName<>'HUF' And IsNull(CurrencyName)=False And DeliveryNoteInType.IsPrice=True")>
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property

    Private _Note As String
    ''' <summary>
    ''' Size(-1) maps the column to an unlimited-length text field instead of the default string
    ''' length.
    ''' </summary>
    <Size(-1)>
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Note", _Note, value)
        End Set
    End Property

    ''' <summary>
    ''' Set True on creation. The Appearance rules treat False as the read-only state, in which
    ''' every header field, the row entry fields and the save, delete and row actions are locked.
    ''' NonCloneable keeps a copy from inheriting this state.
    ''' </summary>
    Private _IsEditable As Boolean
    <NonCloneable()>
    Public Property IsEditable As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property

    ''' <summary>
    ''' When True, list views show the whole row in red, and the storno and storage-generation
    ''' actions are disabled. The storno action is enabled only when IsStorno is False and
    ''' IsEditable is False.
    ''' </summary>
    Private _IsStorno As Boolean
    <NonCloneable()>
    Public Property IsStorno As Boolean
        Get
            Return _IsStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsStorno", _IsStorno, value)
        End Set
    End Property

    ''' <summary>
    ''' Filled once in OnSaving from GeneralFunction.GetSQLTime, and read-only in the UI.
    ''' </summary>
    Private _ObjectCreated As Date
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _IsControlled As Boolean
    Public Property IsControlled As Boolean
        Get
            Return _IsControlled
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsControlled", _IsControlled, value)
        End Set
    End Property

    Private _IsStoraged As Boolean
    Public Property IsStoraged As Boolean
        Get
            Return _IsStoraged
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsStoraged", _IsStoraged, value)
        End Set
    End Property

    ''' <summary>
    ''' Aggregated makes the attached FileData part of this header, so it is saved and deleted
    ''' together with it; ExpandObjectMembers.Never shows it as a single editor.
    ''' </summary>
    Private _DocumentFile As FileData
    <Aggregated, ExpandObjectMembers(ExpandObjectMembers.Never)>
    Public Property DocumentFile() As FileData
        Get
            Return _DocumentFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("DocumentFile", _DocumentFile, value)
        End Set
    End Property


    ' NONPERSISTENCE FIELDS
    Private _row_OrderOutRows As OrderOutRows
    ''' <summary>
    ''' The lookup editor's choices come from the private OrderOutRows property. Choosing a row
    ''' prefills the other row_ fields, which the user can still adjust before adding the row.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <ImmediatePostData()>
    <DataSourceProperty("OrderOutRows")>
    Public Property row_OrderOutRows() As OrderOutRows
        Get
            Return _row_OrderOutRows
        End Get
        Set(ByVal value As OrderOutRows)
            SetPropertyValue("row_OrderOutRows", _row_OrderOutRows, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not value Is Nothing Then
                    ' Order matters: assigning row_Products runs that property's setter, which
                    ' copies the product's list prices. The next lines then overwrite those prices
                    ' with the order row's own prices, so the order row wins.
                    row_Products = value.Products
                    ' Prefills only the quantity still open on the order; for example, QTT 10 with
                    ' QTT_DeliveryNoteIn 4 gives 6.
                    row_QTT = value.QTT - value.QTT_DeliveryNoteIn
                    row_ListPriceHUF = value.ListPriceHUF
                    row_ListPriceDEV = value.ListPriceDEV
                    row_DiscountPercent = value.DiscountPercent
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Required only in aToTableDeliveryNoteIn_Context, the validation context checked when the
    ''' entry fields are turned into a row, so saving the header does not demand it.
    ''' </summary>
    Private _row_Products As Products
    <NonPersistent()>
    <VisibleInListView(False)>
    <ImmediatePostData()>
    <RuleRequiredField("DeliveryNoteInHeader.row_Products", "aToTableDeliveryNoteIn_Context")>
    Public Property row_Products() As Products
        Get
            Return _row_Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("row_Products", _row_Products, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Reads the property back after SetPropertyValue, so a product cleared to Nothing
                ' leaves the current prices untouched.
                If Not row_Products Is Nothing Then
                    row_ListPriceHUF = row_Products.ListPriceInHUF
                    row_ListPriceDEV = row_Products.ListPriceInDEV
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must be between 0.001 and 999999999 in the add-row context, so zero or negative quantities
    ''' are rejected.
    ''' </summary>
    Private _row_QTT As Double
    <NonPersistent()>
    <VisibleInListView(False)>
    <RuleRange("DeliveryNoteInHeader.row_QTT", "aToTableDeliveryNoteIn_Context", 0.001, 999999999)>
    Public Property row_QTT() As Double
        Get
            Return _row_QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_QTT", _row_QTT, value)
        End Set
    End Property

    ''' <summary>
    ''' Checked only when the currency is HUF and the type is priced, which is also the only case in
    ''' which this field is visible.
    ''' </summary>
    Private _row_ListPriceHUF As Double
    <NonPersistent()>
    <VisibleInListView(False)>
    <RuleRange("DeliveryNoteInHeader.row_ListPriceHUF", "aToTableDeliveryNoteIn_Context", 0.001, 999999999, TargetCriteria:="CurrencyName.ShortName='HUF' And DeliveryNoteInType.IsPrice=True")>
    Public Property row_ListPriceHUF() As Double
        Get
            Return _row_ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_ListPriceHUF", _row_ListPriceHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' The non-HUF counterpart of row_ListPriceHUF; it is checked only when a currency other than
    ''' HUF is set on a priced note.
    ''' </summary>
    Private _row_ListPriceDEV As Double
    <NonPersistent()>
    <VisibleInListView(False)>
    <RuleRange("DeliveryNoteInHeader.row_ListPriceDEV", "aToTableDeliveryNoteIn_Context", 0.001, 999999999, TargetCriteria:="CurrencyName.ShortName<>'HUF' And IsNull(CurrencyName)=False And DeliveryNoteInType.IsPrice=True")>
    Public Property row_ListPriceDEV() As Double
        Get
            Return _row_ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_ListPriceDEV", _row_ListPriceDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' Accepts 0 to 99 in the add-row context, so a 100 percent discount is rejected.
    ''' </summary>
    Private _row_DiscountPercent As Double
    <NonPersistent()>
    <VisibleInListView(False)>
    <RuleRange("DeliveryNoteInHeader.row_DiscountPercent", "aToTableDeliveryNoteIn_Context", 0, 99)>
    Public Property row_DiscountPercent() As Double
        Get
            Return _row_DiscountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_DiscountPercent", _row_DiscountPercent, value)
        End Set
    End Property

    Private _row_NoteRows As String
    <NonPersistent()>
    <VisibleInListView(False)>
    Public Property row_NoteRows() As String
        Get
            Return _row_NoteRows
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_NoteRows", _row_NoteRows, value)
        End Set
    End Property

    Private _row_PacketNumber As String
    <NonPersistent()>
    <VisibleInListView(False)>
    Public Property row_PacketNumber() As String
        Get
            Return _row_PacketNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_PacketNumber", _row_PacketNumber, value)
        End Set
    End Property

    Private _row_Weight As Double
    <NonPersistent()>
    <VisibleInListView(False)>
    Public Property row_Weight() As Double
        Get
            Return _row_Weight
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_Weight", _row_Weight, value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other row_ fields it has no VisibleInListView(False) attribute, but the
    ''' IsEditable rule still hides it in the same way.
    ''' </summary>
    Private _row_WeightMode As eWeightMode
    <NonPersistent()>
    Public Property row_WeightMode() As eWeightMode
        Get
            Return _row_WeightMode
        End Get
        Set(ByVal value As eWeightMode)
            SetPropertyValue("row_WeightMode", _row_WeightMode, value)
        End Set
    End Property

    ''' <summary>
    ''' Uses the Country class from the DevExpress base implementation library, not a class defined
    ''' in this module.
    ''' </summary>
    Private _row_CountryFrom As DevExpress.Persistent.BaseImpl.Country
    <NonPersistent()>
    <VisibleInListView(False)>
    Public Property row_CountryFrom() As DevExpress.Persistent.BaseImpl.Country
        Get
            Return _row_CountryFrom
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.Country)
            SetPropertyValue("row_CountryFrom", _row_CountryFrom, value)
        End Set
    End Property

    ' START LIST OF COLLECTION VIEW
    <Browsable(False)>
    <VisibleInListView(False)>
    Private ReadOnly Property OrderOutRows() As XPCollection(Of OrderOutRows)
        Get
            ' Offers only order rows whose header is finalized (IsEditable False), not storno, and
            ' matches this note's sender and customer, and which still have an open quantity
            ' (QTT_DeliveryNoteIn below QTT).
            Dim sCritOederOrder As String = "OrderOutHeader.IsEditable = False and OrderOutHeader.IsStorno = False and OrderOutHeader.CustomersFrom.Oid=? "
            sCritOederOrder = sCritOederOrder & " and OrderOutHeader.CustomersOrder.Oid=? and QTT_DeliveryNoteIn<QTT"
            ' Built anew on each read, with the two ? parameters filled in order. It reads
            ' CustomersFrom.Oid and Customers.Oid, so both must be set; the row tabs stay hidden
            ' until they are.
            Return New XPCollection(Of OrderOutRows)(Session, CriteriaOperator.Parse(sCritOederOrder, CustomersFrom.Oid, Customers.Oid))
        End Get
    End Property

    ''' <summary>
    ''' One-to-many association: each DeliveryNoteInRows holds the back reference, and GetCollection
    ''' returns the lazily loaded, tracked list of those rows.
    ''' </summary>
    <Association("DeliveryNoteInHeader-DeliveryNoteInRows", GetType(DeliveryNoteInRows))>
    <VisibleInListView(False)>
    Public ReadOnly Property DeliveryNoteInrows As XPCollection(Of DeliveryNoteInRows)
        Get
            Return GetCollection(Of DeliveryNoteInRows)("DeliveryNoteInrows")
        End Get
    End Property

    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property StorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows)
        Get
            ' Follows two references from the output rows back to this header, so the list covers
            ' every storage-out record fed by any of this note's storage-in rows.
            Dim crit As CriteriaOperator = CriteriaOperator.Parse("StorageInRows.DeliveryNoteInRows.DeliveryNoteInHeader=?", Me)
            Return New XPCollection(Of StorageOutRowsInRows)(Session, crit)
        End Get
    End Property

    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property StorageInRows As XPCollection(Of StorageInRows)
        Get
            ' Matches storage-in rows through their DeliveryNoteInRows reference, passing Me as
            ' the criteria parameter.
            Dim crit As CriteriaOperator = CriteriaOperator.Parse("DeliveryNoteInRows.DeliveryNoteInHeader=?", Me)
            Return New XPCollection(Of StorageInRows)(Session, crit)
        End Get
    End Property

    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property DeliveryNoteInRRFC As XPCollection(Of DeliveryNoteInRRFC)
        Get
            ' Uses the same path as StorageInRows, applied to DeliveryNoteInRRFC records.
            Dim crit As CriteriaOperator = CriteriaOperator.Parse("DeliveryNoteInRows.DeliveryNoteInHeader=?", Me)
            Return New XPCollection(Of DeliveryNoteInRRFC)(Session, crit)
        End Get
    End Property

    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property DisplayName As String
        Get
            ' Used as the default display text. Nothing strings concatenate as empty text, so an
            ' unnumbered draft starts with ", ". CStr formats the date with the current culture,
            ' and an unset date shows the Date default.
            Return DocumentNumber & ", " & DocumentNumberIn & ", " & CStr(DateExecution)
        End Get
    End Property

    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property OrderInTo As XPCollection(Of OrderInTo)
        Get
            ' The criteria 1=2 never matches, so the collection starts empty and only the objects
            ' added below end up in it.
            Dim oResult As New XPCollection(Of OrderInTo)(Session, CriteriaOperator.Parse("1=2"))
            For Each item In DeliveryNoteInrows
                If Not item.OrderOutRows Is Nothing Then
                    ' Runs one query for each delivery row that references an order row; rows
                    ' without one are skipped.
                    Dim oOrderInTo As New XPCollection(Of OrderInTo)(Session, CriteriaOperator.Parse("OrderOutRows=?", item.OrderOutRows))
                    For Each itemItem In oOrderInTo
                        oResult.Add(itemItem)
                    Next
                End If
            Next
            Return oResult
        End Get
    End Property

End Class
