' Holds an incoming offer request as an XPO persistent object. It references a registry header,
' CustomersFrom, customer, contact, job number and a responsible HRPerson. It also carries a
' document number, a state, execution and validity dates, a qualification flag, and free-text
' copies of customer, contact and job details. Rows live in OfferAskInRows and attachments in
' OfferAskInDocuments through named associations. OnSaving stamps the creation time and user on
' the first save, and two appearance rules keep those stamps read-only in views.
Imports System
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Utils
Imports SQLConnector
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
<Appearance("OfferAskIn - Disable ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<Appearance("OfferAskIn - Disable UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
Public Class OfferAskIn
    Inherits BaseObject

    ''' <summary>
    ''' XPO creates and loads instances through this session constructor, which binds the object to
    ''' the session that tracks and saves it.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only until the first commit, so each record is stamped once and
        ' later saves keep the original values.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user's key is looked up in this object's session, giving a User instance
            ' that XPO accepts as a reference from this object.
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

    ''' <summary>
    ''' DocumentNumber has no default value and no generation logic here; it stays Nothing until
    ''' something assigns it.
    ''' </summary>
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _DocumentNumber As String

    Public Property OfferAskInState() As eOfferAskInState
        Get
            Return _OfferAskInState
        End Get
        Set(ByVal value As eOfferAskInState)
            SetPropertyValue("OfferAskInState", _OfferAskInState, value)
        End Set
    End Property
    Private _OfferAskInState As eOfferAskInState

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
            ' Stored with its time part intact, unlike OfferAnswerIn.DateValid, which keeps only
            ' the date.
            SetPropertyValue("DateValid", _DateValid, value)
        End Set
    End Property
    Private _DateValid As DateTime

    ''' <summary>
    ''' NonCloneable leaves the stamp out of XAF clones; the copy is a new object, so OnSaving
    ''' stamps it on its own first save.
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
    ''' New objects start unqualified, at False; nothing in this class sets it otherwise.
    ''' </summary>
    Public Property IsQualified As Boolean
        Get
            Return _IsQualified
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsQualified", _IsQualified, value)
        End Set
    End Property
    Private _IsQualified As Boolean = False

    ''' <summary>
    ''' CustomersName and the contact and job name fields that follow are independent strings. This
    ''' class does not fill them from Customers, Contacts or JobNumberObjects, so they can differ
    ''' from the referenced records. Without a Size attribute, XPO maps each of them to a
    ''' 100-character column.
    ''' </summary>
    Public Property CustomersName As String
        Get
            Return _CustomersName
        End Get
        Set(value As String)
            SetPropertyValue("CustomersName", _CustomersName, value)
        End Set
    End Property
    Private _CustomersName As String
    Public Property ContactsName As String
        Get
            Return _ContactsName
        End Get
        Set(value As String)
            SetPropertyValue("ContactsName", _ContactsName, value)
        End Set
    End Property
    Private _ContactsName As String
    Public Property ContactsPhone As String
        Get
            Return _ContactsPhone
        End Get
        Set(value As String)
            SetPropertyValue("ContactsPhone", _ContactsPhone, value)
        End Set
    End Property
    Private _ContactsPhone As String
    Public Property ContactsEMail As String
        Get
            Return _ContactsEMail
        End Get
        Set(value As String)
            SetPropertyValue("ContactsEMail", _ContactsEMail, value)
        End Set
    End Property
    Private _ContactsEMail As String
    Public Property JobNumberName As String
        Get
            Return _JobNumberName
        End Get
        Set(value As String)
            SetPropertyValue("JobNumberName", _JobNumberName, value)
        End Set
    End Property
    Private _JobNumberName As String
    ''' <summary>
    ''' The association name must equal the one on OfferAskInRows.OfferAskIn. The collection lists
    ''' the rows that point here and is hidden from list and lookup list views.
    ''' </summary>
    <Association("OfferAskIn-OfferAskInRows", GetType(OfferAskInRows)), VisibleInLookupListView(False), VisibleInListView(False)> _
    Public ReadOnly Property OfferAskInRows() As XPCollection(Of OfferAskInRows)
        Get
            Return GetCollection(Of OfferAskInRows)("OfferAskInRows")
        End Get
    End Property

    ''' <summary>
    ''' Pairs with OfferAskInDocuments.OfferAskIn; adding an attachment here sets its OfferAskIn
    ''' reference.
    ''' </summary>
    <Association("OfferAskIn-OfferAskInDocuments", GetType(OfferAskInDocuments)), VisibleInLookupListView(False), VisibleInListView(False)> _
    Public ReadOnly Property OfferAskInDocuments() As XPCollection(Of OfferAskInDocuments)
        Get
            Return GetCollection(Of OfferAskInDocuments)("OfferAskInDocuments")
        End Get
    End Property

End Class
