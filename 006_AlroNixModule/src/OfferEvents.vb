' Persistent offer event that records, for an originating customer and a partner customer, a job
' number and an operation, an event of a kind given by eOfferEventsType. OnSaving stamps the
' creation time and user only while the object is still new, so the stamps are written once and
' are not refreshed by later edits. Both stamps are NonCloneable, so a cloned event is left
' without them until its own first save stamps it. Each property goes through SetPropertyValue, so
' changes mark the event modified and raise change notification.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class OfferEvents
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    ' Constructors and Methods
    '------------------------------------------------------------------------------------------
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' The new-object check makes the stamps part of the first insert only. The current user is
    ''' looked up again by key in this session, so the reference is valid within the session that
    ''' saves the event.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If
    End Sub

    ' Fields...
    '------------------------------------------------------------------------------------------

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
    ''' The event kind is an enum value, so the stored value is the enum's underlying number.
    ''' </summary>
    Private _OfferEventsType As eOfferEventsType
    Public Property OfferEventsType() As eOfferEventsType
        Get
            Return _OfferEventsType
        End Get
        Set(ByVal value As eOfferEventsType)
            SetPropertyValue(Of eOfferEventsType)("OfferEventsType", _OfferEventsType, value)
        End Set
    End Property

    Private _JobNumberObjects As JobNumberObjects
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    ''' <summary>
    ''' The operation is a plain reference with no association, so events do not appear in any
    ''' collection on Operations.
    ''' </summary>
    Private _Operations As Operations
    Public Property Operations() As Operations
        Get
            Return _Operations
        End Get
        Set(ByVal value As Operations)
            SetPropertyValue(Of Operations)("Operations", _Operations, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' Marking the stamps NonCloneable keeps a clone from carrying the original's time and user.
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

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable()> _
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

End Class
