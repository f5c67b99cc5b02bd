' Persistent customer record built on XPO. It extends Organization with owned child collections,
' references to other business objects and plain scalar fields, and the partial declaration in
' Customers.RegistrationMailAndCredit.vb adds three more fields to the same class. Every setter
' goes through SetPropertyValue, which stores the value in its backing field and raises the change
' notification the framework uses to track modifications, so writing a backing field directly
' bypasses that tracking. Collections are created by GetCollection and tied to their child class
' by the name in their Association attribute. No property here validates or transforms its value.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A customer or partner (also the base of CustomersFrom, the own companies, and CustomersOrder). Stored in Organization/Customers.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Customers")>
Public Class Customers
    Inherits Organization

    ''' <summary>
    ''' XPO needs this session constructor to create and load instances. The session passed in
    ''' decides which unit of work the customer belongs to.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Contacts is the only collection here without Aggregated, so its items are independent
    ''' objects linked to the customer rather than parts of it.
    ''' </summary>
    <Association("Contacts")>
    Public ReadOnly Property Contacts() As XPCollection(Of Contacts)
        Get
            ' The string given to GetCollection must equal the property name, because XPO finds
            ' the association member by that name.
            Return GetCollection(Of Contacts)("Contacts")
        End Get
    End Property

    ''' <summary>
    ''' Aggregated makes bank accounts parts of the customer: they are edited within it and deleted
    ''' together with it.
    ''' </summary>
    <Association("CustomerBankAccounts"), Aggregated>
    Public ReadOnly Property CustomerBankAccounts() As XPCollection(Of CustomerBankAccounts)
        Get
            Return GetCollection(Of CustomerBankAccounts)("CustomerBankAccounts")
        End Get
    End Property

    ''' <summary>
    ''' The association name pairs both classes as Customers-CustomersAddress, and the child class
    ''' must carry the same name on its reference back. Renaming either side breaks the link.
    ''' </summary>
    <Association("Customers-CustomersAddress"), Aggregated>
    Public ReadOnly Property CustomersAddress() As XPCollection(Of CustomersAddress)
        Get
            ' GetCollection takes the property name, not the association name from the attribute
            ' above. The two differ here.
            Return GetCollection(Of CustomersAddress)("CustomersAddress")
        End Get
    End Property

    <Association("Customers-CustomersFileAttachment"), Aggregated>
    Public ReadOnly Property CustomersFileAttachment() As XPCollection(Of CustomersFileAttachment)
        Get
            Return GetCollection(Of CustomersFileAttachment)("CustomersFileAttachment")
        End Get
    End Property

    <Association("Customers-CustomersNGCollection"), Aggregated>
    Public ReadOnly Property CustomersNGCollection() As XPCollection(Of CustomersNGCollection)
        Get
            Return GetCollection(Of CustomersNGCollection)("CustomersNGCollection")
        End Get
    End Property

    <Association("Customers-CustomersNGCollectionWorkSheetType"), Aggregated>
    Public ReadOnly Property CustomersNGCollectionWorkSheetType() As XPCollection(Of CustomersNGCollectionWorkSheetType)
        Get
            Return GetCollection(Of CustomersNGCollectionWorkSheetType)("CustomersNGCollectionWorkSheetType")
        End Get
    End Property


    ''' <summary>
    ''' Unlimited size maps the note to a text column with no length limit. Strings without a Size
    ''' attribute, like most below, get XPO's default column size of 100 characters.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property AssetsHandling_Note() As String
        Get
            Return _AssetsHandling_Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("AssetsHandling_Note", _AssetsHandling_Note, value)
        End Set
    End Property
    Private _AssetsHandling_Note As String


    ''' <summary>The birth place as an address (CustomersVC copies its City to the contact's BirthPlace).</summary>
    <Aggregated>
    Public Property BirthAddress() As Address
        Get
            Return _BirthAddress
        End Get
        Set(ByVal value As Address)
            SetPropertyValue(Of Address)("BirthAddress", _BirthAddress, value)
        End Set
    End Property
    ''' <summary>
    ''' Because BirthAddress is Aggregated, the referenced Address is owned by this customer and is
    ''' deleted with it instead of being shared.
    ''' </summary>
    Private _BirthAddress As Address


    ''' <summary>
    ''' DateTime is a value type, so a customer with no birth date entered still holds DateTime's
    ''' default value rather than Nothing.
    ''' </summary>
    Public Property BirthDate() As DateTime
        Get
            Return _BirthDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("BirthDate", _BirthDate, value)
        End Set
    End Property
    Private _BirthDate As DateTime


    Public Property CRM_Leads() As CRM_Leads
        Get
            Return _CRM_Leads
        End Get
        Set(ByVal value As CRM_Leads)
            SetPropertyValue(Of CRM_Leads)("CRM_Leads", _CRM_Leads, value)
        End Set
    End Property
    Private _CRM_Leads As CRM_Leads


    ''' <summary>
    ''' The value is a plain integer with no range check, and an unset value reads as 0.
    ''' </summary>
    Public Property CreditlineDay() As Integer
        Get
            Return _CreditlineDay
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue(Of Integer)("CreditlineDay", _CreditlineDay, value)
        End Set
    End Property
    Private _CreditlineDay As Integer


    Public Property CustomerNumber() As String
        Get
            Return _CustomerNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("CustomerNumber", _CustomerNumber, value)
        End Set
    End Property
    Private _CustomerNumber As String


    ''' <summary>
    ''' This is a one-way reference to a separately persisted parameters object. No Association
    ''' attribute is declared, so no collection is kept in step with it.
    ''' </summary>
    Public Property CustomersGLParameters() As CustomersGLParameters
        Get
            Return _CustomersGLParameters
        End Get
        Set(ByVal value As CustomersGLParameters)
            SetPropertyValue(Of CustomersGLParameters)("CustomersGLParameters", _CustomersGLParameters, value)
        End Set
    End Property
    Private _CustomersGLParameters As CustomersGLParameters


    Public Property IsAssetsHandling() As Boolean
        Get
            Return _IsAssetsHandling
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsAssetsHandling", _IsAssetsHandling, value)
        End Set
    End Property
    Private _IsAssetsHandling As Boolean


    ''' <summary>
    ''' The enum is stored as its underlying value, so a new customer starts at the enum value 0
    ''' until one is chosen.
    ''' </summary>
    Public Property LateChargesCountMode() As LateChargesCountMode
        Get
            Return _LateChargesCountMode
        End Get
        Set(ByVal value As LateChargesCountMode)
            SetPropertyValue(Of LateChargesCountMode)("LateChargesCountMode", _LateChargesCountMode, value)
        End Set
    End Property
    Private _LateChargesCountMode As LateChargesCountMode


    Public Property MasterBusinessDirectory() As BusinessDirectory
        Get
            Return _MasterBusinessDirectory
        End Get
        Set(ByVal value As BusinessDirectory)
            SetPropertyValue(Of BusinessDirectory)("MasterBusinessDirectory", _MasterBusinessDirectory, value)
        End Set
    End Property
    Private _MasterBusinessDirectory As BusinessDirectory


    Public Property MotherName() As String
        Get
            Return _MotherName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("MotherName", _MotherName, value)
        End Set
    End Property
    Private _MotherName As String


    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
        End Set
    End Property
    Private _PaymentOption As PaymentOption


    ''' <summary>
    ''' Pricing and PricingIn are two independent references to the same Pricing type, each in its
    ''' own column. They may point to the same record or to different ones.
    ''' </summary>
    Public Property Pricing() As Pricing
        Get
            Return _Pricing
        End Get
        Set(ByVal value As Pricing)
            SetPropertyValue(Of Pricing)("Pricing", _Pricing, value)
        End Set
    End Property
    Private _Pricing As Pricing


    Public Property PricingIn() As Pricing
        Get
            Return _PricingIn
        End Get
        Set(ByVal value As Pricing)
            SetPropertyValue(Of Pricing)("PricingIn", _PricingIn, value)
        End Set
    End Property
    Private _PricingIn As Pricing


    <Size(SizeAttribute.Unlimited)>
    Public Property Profile() As String
        Get
            Return _Profile
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Profile", _Profile, value)
        End Set
    End Property
    Private _Profile As String


    Public Property QualityOption() As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property
    Private _QualityOption As QualityOption


    Public Property ShipmentOption() As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue(Of ShipmentOption)("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property
    Private _ShipmentOption As ShipmentOption


    ''' <summary>
    ''' SupplierMark uses the default column size, while SupplierMarkInfo below is declared
    ''' unlimited.
    ''' </summary>
    Public Property SupplierMark() As String
        Get
            Return _SupplierMark
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SupplierMark", _SupplierMark, value)
        End Set
    End Property
    Private _SupplierMark As String


    <Size(SizeAttribute.Unlimited)>
    Public Property SupplierMarkInfo() As String
        Get
            Return _SupplierMarkInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SupplierMarkInfo", _SupplierMarkInfo, value)
        End Set
    End Property
    Private _SupplierMarkInfo As String


    Public Property TAJNumber() As String
        Get
            Return _TAJNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("TAJNumber", _TAJNumber, value)
        End Set
    End Property
    Private _TAJNumber As String


    Public Property Url_DH() As String
        Get
            Return _Url_DH
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Url_DH", _Url_DH, value)
        End Set
    End Property
    Private _Url_DH As String


    ''' <summary>
    ''' VATNumber and VATNumberEU are stored independently. Nothing here derives one from the other
    ''' or checks their format.
    ''' </summary>
    Public Property VATNumber() As String
        Get
            Return _VATNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("VATNumber", _VATNumber, value)
        End Set
    End Property
    Private _VATNumber As String


    Public Property VATNumberEU() As String
        Get
            Return _VATNumberEU
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("VATNumberEU", _VATNumberEU, value)
        End Set
    End Property
    Private _VATNumberEU As String
End Class
