' Declares three persistent XPO classes. Each has a many-to-one link to
' PartnerAccountConnectionInfoQueryHeader through its own named association. Two of them record
' which CustomersFrom and Customers entries a query selects. The third holds per-partner result
' rows with currency, partner type and two balances. Every setter goes through SetPropertyValue,
' which stores the value, raises change notification and marks the object modified so that it is
' saved.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC

''' <summary>
''' NavigationItem(False) keeps the class out of the navigation. CreatableItem(False) keeps it off
''' the New menu. DeferredDeletion(False) makes deleting physically remove the record instead of
''' only marking it deleted.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class PartnerAccountConnectionInfoQuerySelectedCustomersFrom
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _PartnerAccountConnectionInfoQueryHeader As PartnerAccountConnectionInfoQueryHeader
    ''' <summary>
    ''' XPO pairs this reference with the header's collection by the association name, so the name
    ''' must match the counterpart on the header exactly.
    ''' </summary>
    <Association("PartnerAccountConnectionInfoQueryHeader-PartnerAccountConnectionInfoQuerySelectedCustomersFrom", GetType(PartnerAccountConnectionInfoQueryHeader))>
    Public Property PartnerAccountConnectionInfoQueryHeader() As PartnerAccountConnectionInfoQueryHeader
        Get
            Return _PartnerAccountConnectionInfoQueryHeader
        End Get
        Set(ByVal value As PartnerAccountConnectionInfoQueryHeader)
            SetPropertyValue(Of PartnerAccountConnectionInfoQueryHeader)("PartnerAccountConnectionInfoQueryHeader", _PartnerAccountConnectionInfoQueryHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' A plain reference with no association: the selected CustomersFrom has no collection pointing
    ''' back to these rows.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

End Class

''' <summary>
''' Same pattern as the CustomersFrom selection class, but it stores a selected Customers entry
''' instead.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class PartnerAccountConnectionInfoQuerySelectedCustomers
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _PartnerAccountConnectionInfoQueryHeader As PartnerAccountConnectionInfoQueryHeader
    ''' <summary>
    ''' Its association name differs from the CustomersFrom one, so the header keeps a separate
    ''' collection for each selection type.
    ''' </summary>
    <Association("PartnerAccountConnectionInfoQueryHeader-PartnerAccountConnectionInfoQuerySelectedCustomers", GetType(PartnerAccountConnectionInfoQueryHeader))>
    Public Property PartnerAccountConnectionInfoQueryHeader() As PartnerAccountConnectionInfoQueryHeader
        Get
            Return _PartnerAccountConnectionInfoQueryHeader
        End Get
        Set(ByVal value As PartnerAccountConnectionInfoQueryHeader)
            SetPropertyValue(Of PartnerAccountConnectionInfoQueryHeader)("PartnerAccountConnectionInfoQueryHeader", _PartnerAccountConnectionInfoQueryHeader, value)
        End Set
    End Property
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property
End Class

''' <summary>
''' One query result row per partner, holding both customer references plus currency, partner type
''' and balances.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class PartnerAccountConnectionInfoQueryPartner
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _PartnerAccountConnectionInfoQueryHeader As PartnerAccountConnectionInfoQueryHeader
    <Association("PartnerAccountConnectionInfoQueryHeader-PartnerAccountConnectionInfoQueryPartner", GetType(PartnerAccountConnectionInfoQueryHeader))>
    Public Property PartnerAccountConnectionInfoQueryHeader() As PartnerAccountConnectionInfoQueryHeader
        Get
            Return _PartnerAccountConnectionInfoQueryHeader
        End Get
        Set(ByVal value As PartnerAccountConnectionInfoQueryHeader)
            SetPropertyValue(Of PartnerAccountConnectionInfoQueryHeader)("PartnerAccountConnectionInfoQueryHeader", _PartnerAccountConnectionInfoQueryHeader, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property
    ''' <summary>
    ''' The currency the account is kept in, stored as a reference to a CurrencyName record.
    ''' </summary>
    Private _CurrencyName_Account As CurrencyName
    Public Property CurrencyName_Account() As CurrencyName
        Get
            Return _CurrencyName_Account
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName_Account", _CurrencyName_Account, value)
        End Set
    End Property
    Private _PartnerType As ePartnerType
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property
    ''' <summary>
    ''' The balance expressed in HUF.
    ''' </summary>
    Private _BallanceHUF As Double
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property
    ''' <summary>
    ''' The balance held next to the HUF figure, as a separate Double.
    ''' </summary>
    Private _BallanceDEV As Double
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property
End Class
