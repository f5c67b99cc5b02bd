' Holds one order header as an XPO persistent object: its customer, order, document, contact,
' dates, options, currency, totals and note, plus an associated collection of OrderOutRows. New
' objects get both dates at construction; on save the header gets a document number from the
' chosen document's NumberGenerator and, the first time only, a creation time and user. Choosing a
' CustomersOrderDocuments copies that document's currency. The non-persistent row_* properties are
' scratch input, checked only in the custom "aToTable_OrderOut" validation context. Appearance
' rules lock the form when IsEditable is False and show the price field that matches the currency.
Imports System
Imports System.ComponentModel

Imports DevExpress.Xpo
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance



''' <summary>
''' Each lookup field here is disabled as soon as it holds a value, so it can be filled only once in
''' the detail view. DocumentNumber is always disabled because OnSaving fills it. Only one row price
''' input shows at a time: HUF documents hide row_ListPriceDEV, and any other currency hides
''' row_ListPriceHUF.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("BusinessTransactions")>
<Appearance("OrderOutHeader Disable properties if !IsEditable", TargetItems:="*", Criteria:="!IsEditable", Context:="DetailView", Enabled:=False)>
<Appearance("Disable CustomersOrderDocuments when is not empty", TargetItems:="CustomersOrderDocuments", Criteria:="IsNull(CustomersOrderDocuments) = False", Context:="DetailView", Enabled:=False)>
<Appearance("Disable Contacts when is not empty", TargetItems:="Contacts", Criteria:="IsNull(Contacts) = False", Context:="DetailView", Enabled:=False)>
<Appearance("Disable CustomersFrom when is not empty", TargetItems:="CustomersFrom", Criteria:="IsNull(CustomersFrom) = False", Context:="DetailView", Enabled:=False)>
<Appearance("Disable CustomersOrder when is not empty", TargetItems:="CustomersOrder", Criteria:="IsNull(CustomersOrder) = False", Context:="DetailView", Enabled:=False)>
<Appearance("OrderOutHeader.DocumentNumber", TargetItems:="DocumentNumber", Criteria:="1=1", Context:="DetailView", Enabled:=False)>
<Appearance("OrdersOutHeader.TotalNettoDEV Hide", AppearanceItemType.ViewItem, "CustomersOrderDocuments.CurrencyName.ShortName = 'HUF'", TargetItems:="row_ListPriceDEV", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("OrdersOutHeader.TotalNettoHUF Hide", AppearanceItemType.ViewItem, "CustomersOrderDocuments.CurrencyName.ShortName != 'HUF'", TargetItems:="row_ListPriceHUF", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable ObjectCreated OrderOutHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<Appearance("Disable UserCreated OrderOutHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
<Appearance("OrdersOutHeader row properties Hide, when IsEditable=False", AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="row_Products;row_QTT;row_ListPriceHUF;row_ListPriceDEV;row_DiscountPercent", Visibility:=ViewItemVisibility.Hide)> _
Public Class OrderOutHeader : Inherits BaseObject

    Private _CustomersFrom As CustomersFrom
    Private _CustomersOrder As CustomersOrder
    Private _CustomersOrderDocuments As CustomersOrderDocuments
    Private _Contacts As Contacts
    Private _DocumentNumber As String
    Private _DateCreated As DateTime
    Private _DateExecution As DateTime
    Private _ObjectCreated As DateTime
    Private _UserCreated As User
    Private _PaymentOption As PaymentOption
    Private _ShipmentOption As ShipmentOption
    Private _QualityOption As QualityOption
    Private _CurrencyName As CurrencyName
    ''' <summary>
    ''' Defaults to True so new headers can be edited; setting it False disables every detail-view
    ''' item and hides the row_* input fields.
    ''' </summary>
    Private _IsEditable As Boolean = True
    Private _IsStorno As Boolean = False
    Private _OrderOutHeader As OrderOutHeader
    ''' <summary>
    ''' Both totals start at zero and nothing in this class recalculates them.
    ''' </summary>
    Private _TotalNettoHUF As Double = 0
    Private _TotalNettoDEV As Double = 0
    Private _Note As String

    ''' <summary>
    ''' XPO calls AfterConstruction for newly created objects only, not for loaded ones, so the two
    ''' dates are stamped once, from GeneralFunction.GetSQLTime for this session.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.DateCreated = GeneralFunction.GetSQLTime(Me.Session)
        Me.DateExecution = GeneralFunction.GetSQLTime(Me.Session)
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' A number is generated only while DocumentNumber is empty, so a saved header keeps its
        ' number on later saves. CustomersOrderDocuments and its NumberGenerator must already be
        ' set at this point, since the call dereferences both.
        If String.IsNullOrEmpty(Me.DocumentNumber) Then
            Me.DocumentNumber = CStr(Me.CustomersOrderDocuments.NumberGenerator.GetNewNumber(Me.CustomersOrderDocuments.NumberGenerator, "", ""))
        End If
        ' IsNewObject is true only until the first commit, so the creation time and user are
        ' recorded once. The user is loaded by key into this object's own session so the reference
        ' belongs to the same session as the header.
        If Me.Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
            Me.UserCreated = Me.Session.GetObjectByKey(Of User)(Me.Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The name "OrderOutHeader-OrderOutRows" must match the association on OrderOutRows.
    ''' GetCollection is keyed by this property's name.
    ''' </summary>
    <Association("OrderOutHeader-OrderOutRows", GetType(OrderOutRows))>
    <VisibleInListView(False)>
    Public ReadOnly Property OrderOutRows() As XPCollection(Of OrderOutRows)
        Get
            Return GetCollection(Of OrderOutRows)("OrderOutRows")
        End Get
    End Property


    <RuleRequiredField("OrderOutHeader.CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    <RuleRequiredField("OrderOutHeader-CustomersOrder", DefaultContexts.Save)>
    Public Property CustomersOrder As CustomersOrder
        Get
            Return _CustomersOrder
        End Get
        Set(value As CustomersOrder)
            SetPropertyValue("CustomersOrder", _CustomersOrder, value)
        End Set
    End Property

    ''' <summary>
    ''' The lookup lists only documents whose CustomersOrder equals this header's CustomersOrder.
    ''' ImmediatePostData sends each change at once, so the currency copied in the setter shows
    ''' without waiting for a save.
    ''' </summary>
    <RuleRequiredField("OrderOutHeader.CustomersOrderDocuments", DefaultContexts.Save)>
    <DataSourceCriteria("CustomersOrder='@This.CustomersOrder'")>
    <ImmediatePostData(True)>
    Public Property CustomersOrderDocuments As CustomersOrderDocuments
        Get
            Return _CustomersOrderDocuments
        End Get
        Set(value As CustomersOrderDocuments)
            SetPropertyValue("CustomersOrderDocuments", _CustomersOrderDocuments, value)
            ' This guard keeps a stored CurrencyName from being overwritten while XPO loads or
            ' saves objects. The copy happens only on user edits: picking a document copies its
            ' CurrencyName, and clearing the document clears the currency.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If value IsNot Nothing Then
                    Me.CurrencyName = value.CurrencyName
                Else
                    Me.CurrencyName = Nothing
                End If
            End If
        End Set
    End Property


    Public Property DocumentNumber As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' The lookup lists only contacts whose Customers equals this header's CustomersOrder.
    ''' </summary>
    <RuleRequiredField("RuleRequiredField for OrderOutHeader.Contacts", DefaultContexts.Save)>
    <DataSourceCriteria("Customers='@This.CustomersOrder'")>
    <ImmediatePostData>
    Public Property Contacts As Contacts
        Get
            Return _Contacts
        End Get
        Set(value As Contacts)
            SetPropertyValue("Contacts", _Contacts, value)
        End Set
    End Property

    Public Property DateCreated As DateTime
        Get
            Return _DateCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("DateCreated", _DateCreated, value)
        End Set
    End Property

    Public Property DateExecution As DateTime
        Get
            Return _DateExecution
        End Get
        Set(value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    ''' <summary>
    ''' NonCloneable keeps a copied header from inheriting the creation stamp. OnSaving sets fresh
    ''' values when the copy is first saved.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    <NonCloneable>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Public Property PaymentOption As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(value As PaymentOption)
            SetPropertyValue("PaymentOption", _PaymentOption, value)
        End Set
    End Property

    Public Property ShipmentOption As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(value As ShipmentOption)
            SetPropertyValue("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Public Property QualityOption As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(value As QualityOption)
            SetPropertyValue("QualityOption", _QualityOption, value)
        End Set
    End Property

    <ImmediatePostData(True)>
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Public Property IsEditable As Boolean
        Get
            Return _IsEditable
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property

    Public Property IsStorno As Boolean
        Get
            Return _IsStorno
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsStorno", _IsStorno, value)
        End Set
    End Property

    ''' <summary>
    ''' Refers to another header of the same type. Nothing in this class reads or sets it.
    ''' </summary>
    Public Property OrderOutHeader As OrderOutHeader
        Get
            Return _OrderOutHeader
        End Get
        Set(value As OrderOutHeader)
            SetPropertyValue("OrderOutHeader", _OrderOutHeader, value)
        End Set
    End Property


    Public Property TotalNettoHUF As Double
        Get
            Return _TotalNettoHUF
        End Get
        Set(value As Double)
            SetPropertyValue("TotalNettoHUF", _TotalNettoHUF, value)
        End Set
    End Property

    Public Property TotalNettoDEV As Double
        Get
            Return _TotalNettoDEV
        End Get
        Set(value As Double)
            SetPropertyValue("TotalNettoDEV", _TotalNettoDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' Size(-1) maps the note to an unlimited-length text column.
    ''' </summary>
    <Size(-1)>
    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(value As String)
            SetPropertyValue("Note", _Note, value)
        End Set
    End Property

#Region "OrderOutHeader Rows"

    ''' <summary>
    ''' The row_* properties are never stored. Their rules belong to the "aToTable_OrderOut"
    ''' context, so an ordinary save does not check them.
    ''' </summary>
    <NonPersistent>
    <RuleRequiredField("OrderOutHeader.row_Products", "aToTable_OrderOut")>
    <VisibleInListView(False)>
    <ImmediatePostData(True)>
    Public Property row_Products As Products
        Get
            Return _row_Products
        End Get
        Set(value As Products)
            SetPropertyValue("row_Products", _row_Products, value)
            ' When a product is picked, its list prices fill both price fields. Clearing the
            ' product leaves the prices as they were, because there is no Nothing branch.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If value IsNot Nothing Then
                    row_ListPriceHUF = value.ListPriceInHUF
                    row_ListPriceDEV = value.ListPriceInDEV
                End If
            End If
        End Set
    End Property
    Private _row_Products As Products

    <NonPersistent>
    <RuleRange("OrderOutHeader._row_QTT", "aToTable_OrderOut", 0, 999999999)>
    <VisibleInListView(False)>
    Public Property row_QTT As Double
        Get
            Return _row_QTT
        End Get
        Set(value As Double)
            SetPropertyValue("row_QTT", _row_QTT, value)
        End Set
    End Property
    Private _row_QTT As Double


    <NonPersistent>
    <RuleRange("OrderOutHeader._row_ListPriceHUF", "aToTable_OrderOut", 0.0001, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName='HUF'")>
    <VisibleInListView(False)>
    Public Property row_ListPriceHUF As Double
        Get
            Return _row_ListPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("row_ListPriceHUF", _row_ListPriceHUF, value)
        End Set
    End Property
    Private _row_ListPriceHUF As Double

    <NonPersistent>
    <RuleRange("OrderOutHeader._row_ListPriceDEV", "aToTable_OrderOut", 0.0001, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName!='HUF'")>
    <VisibleInListView(False)>
    Public Property row_ListPriceDEV As Double
        Get
            Return _row_ListPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("row_ListPriceDEV", _row_ListPriceDEV, value)
        End Set
    End Property
    Private _row_ListPriceDEV As Double

    <NonPersistent>
    <RuleRange("OrderOutHeader._row_DiscountPercent", "aToTable_OrderOut", 0, 99)>
    <VisibleInListView(False)>
    Public Property row_DiscountPercent As Double
        Get
            Return _row_DiscountPercent
        End Get
        Set(value As Double)
            SetPropertyValue("row_DiscountPercent", _row_DiscountPercent, value)
        End Set
    End Property
    Private _row_DiscountPercent As Double


    <VisibleInListView(False)>
    Public ReadOnly Property OrderInTo As XPCollection(Of OrderInTo)
        Get
            ' Each read builds a new collection of every OrderInTo with no OrderOutRows link. It
            ' is not filtered by this header.
            Return New XPCollection(Of OrderInTo)(Session, CriteriaOperator.Parse("OrderOutRows is NULL"))
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property DeliveryNoteInRows As XPCollection(Of DeliveryNoteInRows)
        Get
            ' Selects the delivery-note rows whose OrderOutRows belongs to this header. The "?"
            ' placeholder is bound to Me by CriteriaOperator.Parse, and each read of the property
            ' builds a new collection.
            Dim sql As String = "OrderOutRows.OrderOutHeader=?"

            Dim criteria = CriteriaOperator.Parse(sql, Me)

            Return New XPCollection(Of DeliveryNoteInRows)(Session, criteria)
        End Get
    End Property


#End Region

End Class
