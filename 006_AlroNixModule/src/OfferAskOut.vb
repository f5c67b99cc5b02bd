' Persistent outgoing offer request that links an originating customer and a partner customer to a
' contact, a job number, a state, dates, a document number and an optional incoming offer. Its
' rows and documents hang from it through two associations. The controller above finds these
' requests by CustomersFrom, Customers and the eInProgress state, creates them when none is found,
' and adds OfferAskOutRows to them. OnSaving stamps the creation time and the creating user only
' on the first save. Both stamps are NonCloneable, so a clone is left without them until its own
' first save stamps it.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class OfferAskOut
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
    ''' The check runs while the object is still new, so the stamps are written with the first
    ''' insert and later saves leave them unchanged. The current security user is looked up again by
    ''' its key in this object's own session, so the stored reference belongs to the same session as
    ''' the object.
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
            ' SetPropertyValue stores the value, marks the object modified and raises change
            ' notification, so the value is saved with the object.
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

    Private _Contacts As Contacts
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue(Of Contacts)("Contacts", _Contacts, value)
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

    Private _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' The controller gives new requests eInProgress and reuses only requests in that state. Moving
    ''' a request to another state makes the next action create a fresh one.
    ''' </summary>
    Private _OfferAskOutState As eOfferAskOutState
    Public Property OfferAskOutState() As eOfferAskOutState
        Get
            Return _OfferAskOutState
        End Get
        Set(ByVal value As eOfferAskOutState)
            SetPropertyValue(Of eOfferAskOutState)("OfferAskOutState", _OfferAskOutState, value)
        End Set
    End Property

    ''' <summary>
    ''' Nothing here fills DateExecution; it stays at the Date default until it is assigned
    ''' elsewhere.
    ''' </summary>
    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    ''' <summary>
    ''' The controller overwrites DateValid on every pass, including on reused requests, with the
    ''' date from its popup.
    ''' </summary>
    Private _DateValid As Date
    Public Property DateValid() As Date
        Get
            Return _DateValid
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateValid", _DateValid, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable keeps the creation stamps from being copied to a clone. The clone then receives
    ''' its own stamps in OnSaving.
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

    Private _OfferAskIn As OfferAskIn
    ''' <summary>
    ''' The controller does not set this link when it creates requests; it identifies them by
    ''' CustomersFrom and Customers instead.
    ''' </summary>
    Public Property OfferAskIn() As OfferAskIn
        Get
            Return _OfferAskIn
        End Get
        Set(ByVal value As OfferAskIn)
            SetPropertyValue(Of OfferAskIn)("OfferAskIn", _OfferAskIn, value)
        End Set
    End Property

    ' Collections...
    '------------------------------------------------------------------------------------------

    <Association("OfferAskOut-OfferAskOutRows", GetType(OfferAskOutRows)), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property OfferAskOutRows() As XPCollection(Of OfferAskOutRows)
        Get
            ' This collection is the other end of OfferAskOutRows.OfferAskOut under the same
            ' association name. Setting that property on a row places the row here, which is how
            ' the controller attaches rows.
            Return GetCollection(Of OfferAskOutRows)("OfferAskOutRows")
        End Get
    End Property

    ''' <summary>
    ''' Documents attach through their own association and, like the rows, are hidden from list and
    ''' lookup views.
    ''' </summary>
    <Association("OfferAskOut-OfferAskOutDocuments", GetType(OfferAskOutDocuments)), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property OfferAskOutDocuments() As XPCollection(Of OfferAskOutDocuments)
        Get
            Return GetCollection(Of OfferAskOutDocuments)("OfferAskOutDocuments")
        End Get
    End Property

End Class
