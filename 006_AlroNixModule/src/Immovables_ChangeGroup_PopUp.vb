' Non-persistent popup object that carries new values for an immovable's sale and rent flags,
' owner, lessor, sold state and rent state. Each value is paired with a Boolean IsChange_ flag.
' The class never links the two: setting a value leaves its flag as it was. Because the class is
' NonPersistent, XPO creates no table for it, so its values last only as long as the object space
' that holds it.
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo

''' <summary>
''' DefaultClassOptions generates views for the popup, while CreatableItem and NavigationItem keep
''' it out of the New menu and the navigation.
''' </summary>
<DefaultClassOptions()> _
<NonPersistent()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class Immovables_ChangeGroup_PopUp
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)


    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' Flags start False, like every Boolean field, so a freshly created popup marks nothing as
    ''' changed.
    ''' </summary>
    Private _IsChange_CanforSale As Boolean
    Public Property IsChange_CanforSale() As Boolean
        Get
            Return _IsChange_CanforSale
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsChange_CanforSale", _IsChange_CanforSale, value)
        End Set
    End Property
    ''' <summary>
    ''' The backing field is spelled _CanforSale, while the property and the name passed to
    ''' SetPropertyValue are CanForSale; that string must match the property name for change
    ''' notifications to reach bound editors.
    ''' </summary>
    Private _CanforSale As Boolean
    Public Property CanForSale() As Boolean
        Get
            Return _CanforSale
        End Get
        Set(value As Boolean)
            SetPropertyValue("CanForSale", _CanforSale, value)
        End Set
    End Property

    Private _IsChange_CanForRent As Boolean
    Public Property IsChange_CanForRent() As Boolean
        Get
            Return _IsChange_CanForRent
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsChange_CanForRent", _IsChange_CanForRent, value)
        End Set
    End Property
    Private _CanForRent As Boolean
    Public Property CanForRent() As Boolean
        Get
            Return _CanForRent
        End Get
        Set(value As Boolean)
            SetPropertyValue("CanForRent", _CanForRent, value)
        End Set
    End Property

    Private _IsChange_CustomersOwner As Boolean
    Public Property IsChange_CustomersOwner() As Boolean
        Get
            Return _IsChange_CustomersOwner
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsChange_CustomersOwner", _IsChange_CustomersOwner, value)
        End Set
    End Property
    ''' <summary>
    ''' Owner and lessor are separate references; both start as Nothing and may point to the same
    ''' Customers object.
    ''' </summary>
    Private _CustomersOwner As AlroNix.[Module].Customers
    Public Property CustomersOwner() As AlroNix.[Module].Customers
        Get
            Return _CustomersOwner
        End Get
        Set(value As AlroNix.[Module].Customers)
            SetPropertyValue("CustomersOwner", _CustomersOwner, value)
        End Set
    End Property

    Private _IsChange_CustomersLessor As Boolean
    Public Property IsChange_CustomersLessor() As Boolean
        Get
            Return _IsChange_CustomersLessor
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsChange_CustomersLessor", _IsChange_CustomersLessor, value)
        End Set
    End Property
    Private _CustomersLessor As AlroNix.[Module].Customers
    Public Property CustomersLessor() As AlroNix.[Module].Customers
        Get
            Return _CustomersLessor
        End Get
        Set(value As AlroNix.[Module].Customers)
            SetPropertyValue("CustomersLessor", _CustomersLessor, value)
        End Set
    End Property

    Private _IsChange_ImmovableSoldState As Boolean
    Public Property IsChange_ImmovableSoldState() As Boolean
        Get
            Return _IsChange_ImmovableSoldState
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsChange_ImmovableSoldState", _IsChange_ImmovableSoldState, value)
        End Set
    End Property
    ''' <summary>
    ''' The enum state fields start at the enum's default member rather than at an unset marker, so
    ''' the value alone cannot show whether the user picked it; the IsChange_ flag beside it is the
    ''' only such signal in this class.
    ''' </summary>
    Private _ImmovableSoldState As AlroNix.[Module].eImmovableSoldState
    Public Property ImmovableSoldState() As AlroNix.[Module].eImmovableSoldState
        Get
            Return _ImmovableSoldState
        End Get
        Set(value As AlroNix.[Module].eImmovableSoldState)
            SetPropertyValue("ImmovableSoldState", _ImmovableSoldState, value)
        End Set
    End Property

    Private _IsChange_ImmovablesRentState As Boolean
    Public Property IsChange_ImmovablesRentState() As Boolean
        Get
            Return _IsChange_ImmovablesRentState
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsChange_ImmovablesRentState", _IsChange_ImmovablesRentState, value)
        End Set
    End Property
    Private _ImmovablesRentState As AlroNix.[Module].eImmovablesRentState
    Public Property ImmovablesRentState() As AlroNix.[Module].eImmovablesRentState
        Get
            Return _ImmovablesRentState
        End Get
        Set(value As AlroNix.[Module].eImmovablesRentState)
            SetPropertyValue("ImmovablesRentState", _ImmovablesRentState, value)
        End Set
    End Property


End Class
