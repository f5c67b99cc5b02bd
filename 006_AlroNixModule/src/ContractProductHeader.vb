' Persistent contract header that inherits Contracts and carries a set of non-persistent row_
' fields, which act as an entry buffer for composing product rows in the detail view.
' AfterConstruction fills in default VAT, unit and HR responsible person. Choosing a product, an
' existing contract row or an APC sheet line copies its units, VAT or quantity into the buffer
' fields, and ImmediatePostData makes the view refresh after each change. The class-level
' Appearance rules hide or lock items based on currency, ContractTemplate.PartnerType (0 or 1) and
' State = 1. The rows themselves live in the aggregated ContractProductRows collection.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports AlroNix.[Module].BusinessObjects.Notifications


''' <summary>
''' Only one of the two price fields is visible, depending on whether CurrencyName.ShortName is
''' 'HUF'. State = 1 disables every view item and hides the three named actions. Once Customers,
''' CustomersFrom or CurrencyName has a value, that field is locked in the detail view.
''' ContractProductRows stays hidden until a currency is chosen.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Contracts")>
<DefaultProperty("DisplayName")>
<FileAttachment("File")>
<Appearance("Hide row_NettoPriceDEV when DEV is HUF", AppearanceItemType:="ViewItem", TargetItems:="row_NettoPriceDEV", Criteria:="CurrencyName.ShortName = 'HUF'", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide row_NettoPriceHUF when DEV isnot HUF", AppearanceItemType:="ViewItem", TargetItems:="row_NettoPriceHUF", Criteria:="CurrencyName.ShortName <> 'HUF'", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide row_ContractProductRows when ContractTemplate.PartnerType=ePayabels", AppearanceItemType:="ViewItem", TargetItems:="row_ContractProductRows", Criteria:="ContractTemplate.PartnerType=1", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide row_Products when ContractTemplate.PartnerType= eReceivables", AppearanceItemType:="ViewItem", TargetItems:="row_Products", Criteria:="ContractTemplate.PartnerType=0", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide ContractProductRows when CurrencyName is nothing", AppearanceItemType:="LayoutItem", TargetItems:="ContractProductRows", Criteria:="IsNull(CurrencyName) = True", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide ContractProductRows when CurrencyName is nothingViewItem", AppearanceItemType:="ViewItem", TargetItems:="ContractProductRows", Criteria:="IsNull(CurrencyName) = True", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Disable ALL property when State = State.Ready", AppearanceItemType:="ViewItem", TargetItems:="*", Criteria:="State = 1", Enabled:=False)>
<Appearance("Disable Customers when is not empty in invoice ContractProductHeader", Context:="DetailView", TargetItems:="Customers", Criteria:="IsNull(Customers) = False", Enabled:=False)>
<Appearance("Disable CustomersFrom when is not empty in invoice ContractProductHeader", Context:="DetailView", TargetItems:="CustomersFrom", Criteria:="IsNull(CustomersFrom) = False", Enabled:=False)>
<Appearance("Disable CurrencyName when is not empty in invoice CurrencyName", Context:="DetailView", TargetItems:="CurrencyName", Criteria:="IsNull(CurrencyName) = False", Enabled:=False)>
<Appearance("Disable aTotable_ConProd_Payabels when State = State.Ready", AppearanceItemType:="Action", TargetItems:="aTotable_ConProd_Payabels", Criteria:="State = 1", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Disable aTotableD_ConProd when State = State.Ready", AppearanceItemType:="Action", TargetItems:="aTotableD_ConProd_Payabels", Criteria:="State = 1", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Disable aBackToRowEdit_ConProd_Payabels when State = State.Ready", AppearanceItemType:="Action", TargetItems:="aBackToRowEdit_ConProd_Payabels", Criteria:="State = 1", Visibility:=ViewItemVisibility.Hide)>
Public Class ContractProductHeader
    Inherits Contracts
    ''' <summary>
    ''' XPO creates and loads every instance through this Session constructor, so it must stay.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, not for ones loaded from the
    ''' database, so these defaults never overwrite saved data.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Takes the first VAT and Units record flagged DefaultForBusinnes. If no record matches,
        ' FindObject returns Nothing and the field stays empty.
        Me.row_VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
        Me.row_Units = Session.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
        ' The current security user is re-read by key in this object's own session, so the
        ' HRPerson criteria compares objects from the same session. If no HRPerson is linked to
        ' that user, HRResponsible is left Nothing.
        Me.HRResponsible = Session.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))))
    End Sub


    Private _CustomersStoreHouse As Customers
    ''' <summary>
    ''' Required on save only when ContractTemplate.PartnerType = 1. With any other partner type the
    ''' field may stay empty. The next two properties follow the same rule.
    ''' </summary>
    <RuleRequiredField("ContractProductHeader.CustomersStoreHouse", DefaultContexts.Save, TargetCriteria:="ContractTemplate.PartnerType = 1")>
    Public Property CustomersStoreHouse() As Customers
        Get
            Return _CustomersStoreHouse
        End Get
        Set(value As Customers)
            SetPropertyValue(Of Customers)("CustomersStoreHouse", _CustomersStoreHouse, value)
        End Set
    End Property

    Private _AddressStoreHouse As DevExpress.Persistent.BaseImpl.Address
    <RuleRequiredField("ContractProductHeader.AddressStoreHouse", DefaultContexts.Save, TargetCriteria:="ContractTemplate.PartnerType = 1")>
    Public Property AddressStoreHouse() As DevExpress.Persistent.BaseImpl.Address
        Get
            Return _AddressStoreHouse
        End Get
        Set(value As DevExpress.Persistent.BaseImpl.Address)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.Address)("AddressStoreHouse", _AddressStoreHouse, value)
        End Set
    End Property

    Private _Customers2 As Customers
    <RuleRequiredField("ContractProductHeader.Customers2", DefaultContexts.Save, TargetCriteria:="ContractTemplate.PartnerType = 1")>
    Public Property Customers2() As Customers
        Get
            Return _Customers2
        End Get
        Set(value As Customers)
            SetPropertyValue(Of Customers)("Customers2", _Customers2, value)
        End Set
    End Property

    ''' <summary>
    ''' Aggregated means the rows are owned by this header and are saved and deleted together with
    ''' it. The association name must match the one declared on ContractProductRows.
    ''' </summary>
    <Aggregated, Association("ContractProductHeader-ContractProductRows", GetType(ContractProductRows))> <VisibleInListView(False)> ReadOnly Property ContractProductRows() As XPCollection(Of ContractProductRows)
        Get
            Return GetCollection(Of ContractProductRows)("ContractProductRows")
        End Get
    End Property

    Private _row_Products As Products
    ''' <summary>
    ''' NonPersistent, so the value is never stored. It exists only while the row is being edited in
    ''' the view.
    ''' </summary>
    <NonPersistent()> <ImmediatePostData()> <VisibleInListView(False)>
    Public Property row_Products() As Products
        Get
            Return _row_Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("row_Products", _row_Products, value)
            ' Clearing the product leaves the previously copied units and VAT in place.
            If value IsNot Nothing Then
                row_Units = value.Units
                row_VAT = value.VAT
            End If
        End Set
    End Property

    Private _row_ContractProductRows As ContractProductRows
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)>
    <DataSourceCriteria("(QTT-QTT_Out)>0 AND ContractProductHeader.ContractTemplate.PartnerType=1")>
    Public Property row_ContractProductRows() As ContractProductRows
        Get
            Return _row_ContractProductRows
        End Get
        Set(ByVal value As ContractProductRows)
            SetPropertyValue("row_ContractProductRows", _row_ContractProductRows, value)
            ' The copy runs only on user edits. While XPO is loading or saving objects, the
            ' property values are left untouched.
            If Not (Session.IsObjectsLoading Or Session.IsObjectsSaving) Then
                If value IsNot Nothing Then
                    row_Units = value.Units
                    row_VAT = value.VAT
                End If
            End If
        End Set
    End Property

    Private _row_QTT As Double
    ''' <summary>
    ''' Quantity of the row being entered. The user types it, or it is filled from
    ''' SumContractQuantity when an APC sheet line is chosen.
    ''' </summary>
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)> _
    Public Property row_QTT() As Double
        Get
            Return _row_QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_QTT", _row_QTT, value)
        End Set
    End Property

    Private _row_NettoPriceHUF As Double
    ''' <summary>
    ''' Price entered for HUF contracts. The Appearance rules hide it whenever the currency is not
    ''' HUF.
    ''' </summary>
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)> _
    Public Property row_NettoPriceHUF() As Double
        Get
            Return _row_NettoPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_NettoPriceHUF", _row_NettoPriceHUF, value)
        End Set
    End Property

    Private _row_NettoPriceDEV As Double
    ''' <summary>
    ''' Price entered for non-HUF contracts, shown only when CurrencyName.ShortName differs from
    ''' 'HUF'.
    ''' </summary>
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)> _
    Public Property row_NettoPriceDEV() As Double
        Get
            Return _row_NettoPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_NettoPriceDEV", _row_NettoPriceDEV, value)
        End Set
    End Property

    Private _row_VAT As VAT
    ''' <summary>
    ''' Preset by AfterConstruction, then overwritten by whichever product or contract row is
    ''' chosen.
    ''' </summary>
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)>
    Public Property row_VAT() As VAT
        Get
            Return _row_VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("row_VAT", _row_VAT, value)
        End Set
    End Property

    Private _row_Units As Units
    ''' <summary>
    ''' Preset like row_VAT. The APC sheet selection also sets it directly from the product.
    ''' </summary>
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)>
    Public Property row_Units() As Units
        Get
            Return _row_Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue("row_Units", _row_Units, value)
        End Set
    End Property

    Private _row_RowGroup1 As String
    ''' <summary>
    ''' Free-text grouping label for the row being entered. row_RowGroup2 below works the same way.
    ''' </summary>
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)>
    Public Property row_RowGroup1() As String
        Get
            Return _row_RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_RowGroup1", _row_RowGroup1, value)
        End Set
    End Property

    Private _row_RowGroup2 As String
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)>
    Public Property row_RowGroup2() As String
        Get
            Return _row_RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_RowGroup2", _row_RowGroup2, value)
        End Set
    End Property

    Private _row_PaymentOption As PaymentOption
    ''' <summary>
    ''' Payment option for the row being entered. Nothing in this class fills it automatically.
    ''' </summary>
    <NonPersistent(), ImmediatePostData(), VisibleInListView(False)>
    Public Property row_PaymentOption() As PaymentOption
        Get
            Return _row_PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue("row_PaymentOption", _row_PaymentOption, value)
        End Set
    End Property

    Private _row_APCSheetByProducts As APCSheetByProducts
    <NonPersistent()>
    <DataSourceCriteria("APCSheetHeader.Customers='@This.Customers' and APCSheetHeader.CustomersFrom='@This.CustomersFrom'")>
    Public Property row_APCSheetByProducts() As APCSheetByProducts
        Get
            Return _row_APCSheetByProducts
        End Get
        Set(ByVal value As APCSheetByProducts)
            SetPropertyValue("row_APCSheetByProducts", _row_APCSheetByProducts, value)
            If Not (Session.IsObjectsLoading Or Session.IsObjectsSaving) Then
                ' A line without a product is ignored completely, so quantity and units keep their
                ' current values.
                If value IsNot Nothing AndAlso value.Products IsNot Nothing Then
                    ' Assigning row_Products runs its setter, which already copies the product's
                    ' Units and VAT. Then row_QTT takes the sheet's SumContractQuantity, and
                    ' row_Units is set again to the same product unit.
                    row_Products = value.Products
                    row_QTT = value.SumContractQuantity
                    row_Units = value.Products.Units
                End If
            End If
        End Set
    End Property

End Class
