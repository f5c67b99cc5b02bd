' In-memory form object for changing several customer settings at once. Each target value sits
' next to a Boolean whose name starts with Change_. There are twelve such pairs: PaymentOption,
' ShipmentOption, QualityOption, IsAssetsHandling, LateChargesCountMode, CreditlineDay, Pricing,
' PricingIn, CustomersGLParameters, Profile, Country1 and Country2. Because the class is
' non-persistent, nothing entered here reaches the database on its own. Every setter goes through
' SetPropertyValue, so editors bound to the object see each change.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo

''' <summary>
''' NonPersistent means XPO keeps no table for this type. CreatableItem(False) and
''' NavigationItem(False) keep it out of the New menu and the navigation tree.
''' </summary>
<DefaultClassOptions(), NonPersistent(), CreatableItem(False), NavigationItem(False)> _
Public Class Customers_Change_PopUP
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Every Change_ flag starts as False, the Boolean default, because AfterConstruction assigns
    ''' nothing.
    ''' </summary>
    Private _Change_PaymentOption As Boolean
    Public Property Change_PaymentOption As Boolean
        Get
            Return _Change_PaymentOption
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_PaymentOption", _Change_PaymentOption, value)
        End Set
    End Property

    ''' <summary>
    ''' Before any edit, value fields hold Nothing for references, 0 for CreditlineDay and False for
    ''' IsAssetsHandling, so a flag turned on without touching its value leaves that default in
    ''' place.
    ''' </summary>
    Private _PaymentOption As PaymentOption
    Public Property PaymentOption As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
        End Set
    End Property

    Private _Change_ShipmentOption As Boolean
    Public Property Change_ShipmentOption As Boolean
        Get
            Return _Change_ShipmentOption
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_ShipmentOption", _Change_ShipmentOption, value)
        End Set
    End Property

    Private _ShipmentOption As ShipmentOption
    Public Property ShipmentOption As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(value As ShipmentOption)
            SetPropertyValue(Of ShipmentOption)("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Private _Change_QualityOption As Boolean
    Public Property Change_QualityOption As Boolean
        Get
            Return _Change_QualityOption
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_QualityOption", _Change_QualityOption, value)
        End Set
    End Property

    Private _QualityOption As QualityOption
    Public Property QualityOption As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property

    Private _Change_IsAssetsHandling As Boolean
    Public Property Change_IsAssetsHandling As Boolean
        Get
            Return _Change_IsAssetsHandling
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_IsAssetsHandling", _Change_IsAssetsHandling, value)
        End Set
    End Property

    ''' <summary>
    ''' False is both the Boolean default and a legal value here, so this field alone cannot show
    ''' whether it was ever edited; Change_IsAssetsHandling is kept as a separate field.
    ''' </summary>
    Private _IsAssetsHandling As Boolean
    Public Property IsAssetsHandling As Boolean
        Get
            Return _IsAssetsHandling
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsAssetsHandling", _IsAssetsHandling, value)
        End Set
    End Property

    ''' <summary>
    ''' LateChargesCountMode receives no initial value here beyond its type's zero value.
    ''' </summary>
    Private _Change_LateChargesCountMode As Boolean
    Public Property Change_LateChargesCountMode As Boolean
        Get
            Return _Change_LateChargesCountMode
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_LateChargesCountMode", _Change_LateChargesCountMode, value)
        End Set
    End Property

    Private _LateChargesCountMode As LateChargesCountMode
    Public Property LateChargesCountMode As LateChargesCountMode
        Get
            Return _LateChargesCountMode
        End Get
        Set(value As LateChargesCountMode)
            SetPropertyValue(Of LateChargesCountMode)("LateChargesCountMode", _LateChargesCountMode, value)
        End Set
    End Property

    Private _Change_CreditlineDay As Boolean
    Public Property Change_CreditlineDay As Boolean
        Get
            Return _Change_CreditlineDay
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_CreditlineDay", _Change_CreditlineDay, value)
        End Set
    End Property

    ''' <summary>
    ''' Int64 with no range check, so zero or negative day counts are accepted as entered.
    ''' </summary>
    Private _CreditlineDay As Int64
    Public Property CreditlineDay As Int64
        Get
            Return _CreditlineDay
        End Get
        Set(value As Int64)
            SetPropertyValue(Of Int64)("CreditlineDay", _CreditlineDay, value)
        End Set
    End Property

    Private _Change_Pricing As Boolean
    Public Property Change_Pricing As Boolean
        Get
            Return _Change_Pricing
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_Pricing", _Change_Pricing, value)
        End Set
    End Property

    ''' <summary>
    ''' Pricing and PricingIn share the Pricing type but have separate fields and separate flags, so
    ''' either can be set without the other.
    ''' </summary>
    Private _Pricing As Pricing
    Public Property Pricing As Pricing
        Get
            Return _Pricing
        End Get
        Set(value As Pricing)
            SetPropertyValue(Of Pricing)("Pricing", _Pricing, value)
        End Set
    End Property

    Private _Change_PricingIn As Boolean
    Public Property Change_PricingIn As Boolean
        Get
            Return _Change_PricingIn
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_PricingIn", _Change_PricingIn, value)
        End Set
    End Property

    Private _PricingIn As Pricing
    Public Property PricingIn As Pricing
        Get
            Return _PricingIn
        End Get
        Set(value As Pricing)
            SetPropertyValue(Of Pricing)("PricingIn", _PricingIn, value)
        End Set
    End Property

    Private _Change_CustomersGLParameters As Boolean
    Public Property Change_CustomersGLParameters As Boolean
        Get
            Return _Change_CustomersGLParameters
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_CustomersGLParameters", _Change_CustomersGLParameters, value)
        End Set
    End Property

    ''' <summary>
    ''' Like the other reference values, this may be Nothing even when its flag is on, because no
    ''' rule here ties a value to its flag.
    ''' </summary>
    Private _CustomersGLParameters As CustomersGLParameters
    Public Property CustomersGLParameters As CustomersGLParameters
        Get
            Return _CustomersGLParameters
        End Get
        Set(value As CustomersGLParameters)
            SetPropertyValue(Of CustomersGLParameters)("CustomersGLParameters", _CustomersGLParameters, value)
        End Set
    End Property

#Region "Változások vezérlése a felületen."
#Region "Vezérlés"
    ''' <summary>
    ''' Unlike the pairs above, the Profile pair is split into nested regions, one for the flag and
    ''' one for the data; Country1 follows the same layout.
    ''' </summary>
    Private _Change_Profile As Boolean
    Public Property Change_Profile As Boolean
        Get
            Return _Change_Profile
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_Profile", _Change_Profile, value)
        End Set
    End Property
#End Region

#Region "Adatok"
    ''' <summary>
    ''' Profile is free text, so both Nothing and an empty string are possible values when its flag
    ''' is on.
    ''' </summary>
    Private _Profile As String
    Public Property Profile As String
        Get
            Return _Profile
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Profile", _Profile, value)
        End Set
    End Property
#End Region
#End Region

#Region "Change_Country1"
#Region "Vezérlés"
    Private _Change_Country1 As Boolean
    Public Property Change_Country1 As Boolean
        Get
            Return _Change_Country1
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_Country1", _Change_Country1, value)
        End Set
    End Property
#End Region

#Region "Adatok"
    ''' <summary>
    ''' Country1 and Country2 are separate references of the same Country type, each with its own
    ''' flag, so either can be set without the other.
    ''' </summary>
    Private _Country1 As Country

    Public Property Country1 As Country
        Get
            Return _Country1
        End Get
        Set(value As Country)
            SetPropertyValue(Of Country)("Country1", _Country1, value)
        End Set
    End Property
#End Region
#End Region

#Region "Change_Country2"
    ''' <summary>
    ''' Unlike Change_Country1, this pair has no inner regions for flag and data, but the fields
    ''' work the same way.
    ''' </summary>
    Private _Change_Country2 As Boolean
    Public Property Change_Country2 As Boolean
        Get
            Return _Change_Country2
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_Country2", _Change_Country2, value)
        End Set
    End Property

    Private _Country2 As Country
    Public Property Country2 As Country
        Get
            Return _Country2
        End Get
        Set(value As Country)
            SetPropertyValue(Of Country)("Country2", _Country2, value)
        End Set
    End Property
#End Region
#End Region
End Class
