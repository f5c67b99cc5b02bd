' Defines a persistent credit-note header object for the DevExpress XAF/XPO framework. Its rows
' are held in the InvoiceCreditNoteRows class through a named association. A new header gets its
' execution date in AfterConstruction. On its first save, OnSaving stamps the creation time and
' the current user. Validation rules require customer, storage, move type and payment option
' before saving. Appearance rules lock the audit fields in the UI, lock both customer references
' once they are filled, and hide layout item "Item2" until the audit fields are set.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports System
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The class is registered with XAF but kept out of navigation and the New menu. The "1=1" criteria
''' always match, so UserCreated and ObjectCreated can never be edited in views. The IsNull criteria
''' lock CustomersFrom and Customers as soon as they have a value.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
<Appearance("InvoiceCreditNoteHeader - Disable UserCreated all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
<Appearance("InvoiceCreditNoteHeader - Disable ObjectCreated all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<Appearance("InvoiceCreditNoteHeader - Disable CustomersFrom when not empty", AppearanceItemType.ViewItem, "IsNull(CustomersFrom)=False", TargetItems:="CustomersFrom", Enabled:=False)> _
<Appearance("InvoiceCreditNoteHeader - Disable Customers when not empty", AppearanceItemType.ViewItem, "IsNull(Customers)=False", TargetItems:="Customers", Enabled:=False)> _
<Appearance("InvoiceCreditNoteHeader - Hide Item2 when IsNewObject", AppearanceItemType.LayoutItem, "IsNull(ObjectCreated) Or IsNull(UserCreated)", TargetItems:="Item2", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
Public Class InvoiceCreditNoteHeader
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, not when loading from the
    ''' database, so a stored DateExecution is never overwritten here.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        DateExecution = GeneralFunction.GetSQLTime(Session)

    End Sub

    ''' <summary>
    ''' Base OnSaving runs first. The audit stamps then depend on IsNewObject, which is true only
    ''' until the first commit, so creation time and user are written exactly once.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is re-fetched by key inside this object's own Session, because XPO
            ' rejects references to objects owned by a different session.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' The Save-context rule blocks saving while this is null. With the appearance rule, the value
    ''' cannot be changed in the UI after it is picked.
    ''' </summary>
    <RuleRequiredField("InvoiceCreditNoteHeader - CustomersFrom", DefaultContexts.Save)> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)

        End Set
    End Property

    Private _Customers As Customers
    <RuleRequiredField("InvoiceCreditNoteHeader - Customers", DefaultContexts.Save)> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _Storage As Storage
    <RuleRequiredField("InvoiceCreditNoteHeader - Storage", DefaultContexts.Save)> _
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue(Of Storage)("Storage", _Storage, value)

        End Set
    End Property

    Private _StorageMoveType As StorageMoveType
    ''' <summary>
    ''' ImmediatePostData pushes the choice to the object at once. The lookup offers only move types
    ''' whose Storage matches this header's Storage and whose MoveType is 8, so Storage should be
    ''' chosen first.
    ''' </summary>
    <ImmediatePostData()> _
    <RuleRequiredField("InvoiceCreditNoteHeader-StorageMoveType", DefaultContexts.Save)> _
    <DataSourceCriteria("Storage='@This.Storage' AND MoveType=8")> _
    Public Property StorageMoveType() As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(ByVal value As StorageMoveType)
            SetPropertyValue(Of StorageMoveType)("StorageMoveType", _StorageMoveType, value)

        End Set
    End Property

    ''' <summary>
    ''' Starts with the value set in AfterConstruction but stays editable, unlike ObjectCreated.
    ''' </summary>
    Private _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(value As DateTime)
            SetPropertyValue(Of DateTime)("DateExecution", _DateExecution, value)

        End Set
    End Property

    Private _ObjectCreated As DateTime
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue(Of DateTime)("ObjectCreated", _ObjectCreated, value)

        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _PaymentOption As PaymentOption
    <RuleRequiredField("InvoiceCreditNoteHeader - PaymentOption", DefaultContexts.Save)> _
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)

        End Set
    End Property

    ''' <summary>
    ''' No default is assigned, so this holds DateTime's default value until the user sets it.
    ''' </summary>
    Private _DatePayment As DateTime
    Public Property DatePayment() As DateTime
        Get
            Return _DatePayment
        End Get
        Set(value As DateTime)
            SetPropertyValue(Of DateTime)("DatePayment", _DatePayment, value)

        End Set
    End Property

    Private _Description As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)

        End Set
    End Property

    ''' <summary>
    ''' The association name must match the one on InvoiceCreditNoteRows.InvoiceCreditNoteHeader
    ''' exactly. Setting a row's header adds it to this collection, and GetCollection loads the rows
    ''' that point to this header.
    ''' </summary>
    <VisibleInListView(False), Association("InvoiceCreditNoteHeader-InvoiceCreditNoteRows", GetType(InvoiceCreditNoteRows))> _
    Public ReadOnly Property InvoiceCreditNoteRows() As XPCollection(Of InvoiceCreditNoteRows)
        Get
            Return GetCollection(Of InvoiceCreditNoteRows)("InvoiceCreditNoteRows")

        End Get
    End Property

End Class
