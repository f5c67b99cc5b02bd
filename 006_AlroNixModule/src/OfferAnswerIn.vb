' Holds an incoming answer to an offer as an XPO persistent object, with references to a registry
' header, CustomersFrom, customer, contact, job number and an OfferAskOut, plus a state and a
' validity date. Line items live in OfferAnswerInRows and attachments in OfferAnswerInDocuments.
' Each is tied by a named association that must match on both ends. OnSaving stamps ObjectCreated
' and UserCreated on the first save only.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Utils
Imports SQLConnector
Imports DevExpress.ExpressApp.SystemModule


''' <summary>
''' NavigationItem(False) and CreatableItem(False) override those parts of DefaultClassOptions, so
''' the type gets no navigation entry and is not offered by the New action.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class OfferAnswerIn
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Runs only while the record is still unsaved, so later edits and saves never move the
        ' creation time or the creator.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is fetched again by key in this object's own session, because XPO
            ' rejects references to objects owned by another session.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property
    Private _RegistryHeader As RegistryHeader

    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom

    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    Private _Customers As Customers

    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue("Contacts", _Contacts, value)
        End Set
    End Property

    Private _Contacts As Contacts

    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    Private _JobNumberObjects As JobNumberObjects

    Private _DocumentNumber As String


    Public Property DateValid() As DateTime
        Get
            Return _DateValid
        End Get
        Set(ByVal value As DateTime)
            ' Only the date part is kept: a value of 15:20 on some day is stored as 00:00 of that
            ' day, so this field only ever holds whole days.
            SetPropertyValue("DateValid", _DateValid, value.Date)          ' Szerintem ez nem jó, a kesőbbi feldolgozások miatt. 2009.04.30.
        End Set
    End Property
    Private _DateValid As DateTime


    Public Property OfferAnswerInState() As eOfferAnswerInState
        Get
            Return _OfferAnswerInState
        End Get
        Set(ByVal value As eOfferAnswerInState)
            SetPropertyValue("OfferAnswerInState", _OfferAnswerInState, value)
        End Set
    End Property
    Private _OfferAnswerInState As eOfferAnswerInState

    ''' <summary>
    ''' NonCloneable stops XAF cloning from copying the stamp; the clone is a new object, so its
    ''' first save stamps its own time and user.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _ObjectCreated As DateTime

    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User

    Public Property OfferAskOut() As OfferAskOut
        Get
            Return _OfferAskOut
        End Get
        Set(ByVal value As OfferAskOut)
            SetPropertyValue("OfferAskOut", _OfferAskOut, value)
        End Set
    End Property
    Private _OfferAskOut As OfferAskOut

    ''' <summary>
    ''' The association name must equal the one on OfferAnswerInRows.OfferAnswerIn. The collection
    ''' holds the rows that reference this object, and adding a row here sets that reference.
    ''' </summary>
    <Association("OfferAnswerIn-OfferAnswerInRows", GetType(OfferAnswerInRows)), VisibleInLookupListView(False), VisibleInListView(False)> _
    Public ReadOnly Property OfferAnswerInRows() As XPCollection(Of OfferAnswerInRows)
        Get
            Return GetCollection(Of OfferAnswerInRows)("OfferAnswerInRows")
        End Get
    End Property

    ''' <summary>
    ''' Pairs with OfferAnswerInDocuments.OfferAnswerIn, which is declared in
    ''' OfferAskOutDocuments.vb.
    ''' </summary>
    <Association("OfferAnswerIn-OfferAnswerInDocuments", GetType(OfferAnswerInDocuments)), VisibleInLookupListView(False), VisibleInListView(False)> _
     Public ReadOnly Property OfferAnswerInDocuments() As XPCollection(Of OfferAnswerInDocuments)
        Get
            Return GetCollection(Of OfferAnswerInDocuments)("OfferAnswerInDocuments")
        End Get
    End Property

End Class
