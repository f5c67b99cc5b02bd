' Persistent quota line for one customer over a date interval. It references a product, a product
' group and a currency, and holds a planned amount, an actual amount and a Rabbat value as
' Doubles. Nothing is computed or validated in the class; each setter only stores its value
' through SetPropertyValue, which also marks the object modified for the next commit. Users cannot
' create it from the New menu or open it from navigation.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class CustomersQuota
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _Customers As Customers
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _PartnerType As ePartnerType

    ''' <summary>
    ''' Unset DateTime fields hold DateTime.MinValue, and this class enforces no order between
    ''' DateFrom and DateTo, so a stored interval may be empty or reversed.
    ''' </summary>
    Private _DateFrom As DateTime
    Public Property DateFrom As DateTime
        Get
            Return _DateFrom
        End Get
        Set(value As DateTime)
            SetPropertyValue(Of DateTime)("DateFrom", _DateFrom, value)
        End Set
    End Property

    Private _DateTo As DateTime
    Public Property DateTo As DateTime
        Get
            Return _DateTo
        End Get
        Set(value As DateTime)
            SetPropertyValue(Of DateTime)("DateTo", _DateTo, value)
        End Set
    End Property

    ''' <summary>
    ''' Products and ProductsGroups are independent references; nothing here requires either one or
    ''' prevents both from being set at the same time.
    ''' </summary>
    Private _Products As Products
    Public Property Products As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property

    Private _ProductsGroups As ProductsGroups
    Public Property ProductsGroups As ProductsGroups
        Get
            Return _ProductsGroups
        End Get
        Set(value As ProductsGroups)
            SetPropertyValue(Of ProductsGroups)("ProductsGroups", _ProductsGroups, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    ''' <summary>
    ''' Amounts are Doubles, so sums over many quota lines can carry binary rounding error.
    ''' AmountFact is stored as entered and is not derived from other fields here.
    ''' </summary>
    Private _AmountPlan As Double
    Public Property AmountPlan As Double
        Get
            Return _AmountPlan
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AmountPlan", _AmountPlan, value)
        End Set
    End Property

    Private _AmountFact As Double
    Public Property AmountFact As Double
        Get
            Return _AmountFact
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AmountFact", _AmountFact, value)
        End Set
    End Property

    Private _Rabbat As Double
    Public Property Rabbat As Double
        Get
            Return _Rabbat
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Rabbat", _Rabbat, value)
        End Set
    End Property
End Class
