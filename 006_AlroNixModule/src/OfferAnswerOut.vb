' Holds an outgoing answer to an offer as an XPO persistent object and follows the OfferAnswerIn
' pattern. It has no registry header, but adds an execution date, a responsible HRPerson and a
' reference to another OfferAnswerOut. Rows sit in OfferAnswerOutRows and attachments in
' OfferAnswerOutDocuments through named associations. OnSaving fills ObjectCreated and UserCreated
' once, on the first save.
Imports System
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
''' The type has no navigation entry and no New action entry; these settings override those parts of
''' DefaultClassOptions.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class OfferAnswerOut
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Records already in the database skip this step, so the audit stamps reflect only the
        ' first save.
        If Session.IsNewObject(Me) Then
            ' The timestamp comes from GeneralFunction.GetSQLTime called with this object's
            ' session rather than from the local clock.
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' Reloading the user by key in this session keeps the reference within one session,
            ' which XPO requires.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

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

    Public Property OfferAnswerOutState() As eOfferAnswerOutState
        Get
            Return _OfferAnswerOutState
        End Get
        Set(ByVal value As eOfferAnswerOutState)
            SetPropertyValue("OfferAnswerOutState", _OfferAnswerOutState, value)
        End Set
    End Property
    Private _OfferAnswerOutState As eOfferAnswerOutState

    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Private _DateExecution As DateTime

    Public Property DateValid() As DateTime
        Get
            Return _DateValid
        End Get
        Set(ByVal value As DateTime)
            ' Unlike OfferAnswerIn.DateValid, this value is stored with its time of day, so 15:20
            ' stays 15:20.
            SetPropertyValue("DateValid", _DateValid, value)
        End Set
    End Property
    Private _DateValid As DateTime

    ''' <summary>
    ''' Excluded from cloning, so a copy receives fresh stamps from OnSaving on its first save.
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

    Public Property HRPerson_Responsible() As HRPerson
        Get
            Return _HRPerson_Responsible
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPerson_Responsible", _HRPerson_Responsible, value)
        End Set
    End Property
    Private _HRPerson_Responsible As HRPerson

    ''' <summary>
    ''' Refers to another record of the same type. It has no Association, so no inverse collection
    ''' exists on the target.
    ''' </summary>
    Public Property OfferAnswerOut() As OfferAnswerOut
        Get
            Return _OfferAnswerOut
        End Get
        Set(ByVal value As OfferAnswerOut)
            SetPropertyValue("OfferAnswerOut", _OfferAnswerOut, value)
        End Set
    End Property
    Private _OfferAnswerOut As OfferAnswerOut

    ''' <summary>
    ''' Unlike the documents collection, the rows are not hidden from list views. The name must
    ''' match OfferAnswerOutRows.OfferAnswerOut.
    ''' </summary>
    <Association("OfferAnswerOut-OfferAnswerOutRows", GetType(OfferAnswerOutRows))> _
      Public ReadOnly Property OfferAnswerOutRows() As XPCollection(Of OfferAnswerOutRows)
        Get
            Return GetCollection(Of OfferAnswerOutRows)("OfferAnswerOutRows")
        End Get
    End Property

    ''' <summary>
    ''' Pairs with OfferAnswerOutDocuments.OfferAnswerOut, which is declared in
    ''' OfferAskOutDocuments.vb. The collection is hidden from list and lookup list views.
    ''' </summary>
    <Association("OfferAnswerOut-OfferAnswerOutDocuments", GetType(OfferAnswerOutDocuments)), VisibleInLookupListView(False), VisibleInListView(False)> _
     Public ReadOnly Property OfferAnswerOutDocuments() As XPCollection(Of OfferAnswerOutDocuments)
        Get
            Return GetCollection(Of OfferAnswerOutDocuments)("OfferAnswerOutDocuments")
        End Get
    End Property

End Class
