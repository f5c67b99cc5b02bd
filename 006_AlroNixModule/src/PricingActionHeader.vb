' Describes a pricing action: a header that owns its PricingActionRows through a two-sided
' association. The header holds a short name, validity dates, a document number, a currency, and a
' filter criterion edited against the Products type. On the first save, OnSaving stamps the
' creation time and the creating user. IsActive starts False from its field initializer.
' AfterConstruction sets nothing.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
''' <summary>
''' The class is hidden from the navigation menu and the New action.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class PricingActionHeader
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' In this place you can initialize your business objects' default property values.
        ' Do not place initialization code within property setters.
    End Sub

    ''' <summary>
    ''' IsNewObject is true only until the first commit, so the creation stamps are set once and
    ''' later saves keep them.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If (Session.IsNewObject(Me)) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is reloaded by key into this object's session, because an XPO
            ' reference must belong to the same session as its holder.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of Customers)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As Customers

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _ShortName As String

    ''' <summary>
    ''' DateFrom and DateTo are stored as given and default to DateTime.MinValue. No rule here keeps
    ''' DateFrom on or before DateTo.
    ''' </summary>
    Public Property DateFrom() As DateTime
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property
    Private _DateFrom As DateTime
    Public Property DateTo() As DateTime
        Get
            Return _DateTo
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property
    Private _DateTo As DateTime

    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _DocumentNumber As String

    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName

    ''' <summary>
    ''' This read-only helper only names the type that the criteria editor filters, and XPO does not
    ''' store it. CriteriaOptions refers to it by name, so renaming it leaves the editor without a
    ''' target type.
    ''' </summary>
    Private ReadOnly Property ObjectType() As Type
        Get
            Return GetType(Products)
        End Get
    End Property

    ''' <summary>
    ''' The criteria editor builds the filter text over Products members. ImmediatePostData posts
    ''' each change at once, so dependent parts of the view update before saving. Unlimited size
    ''' keeps long filters from being cut.
    ''' </summary>
    <CriteriaOptions("ObjectType"), ImmediatePostData, Size(SizeAttribute.Unlimited)> _
    Public Property Criterion() As String
        Get
            Return _Criterion
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Criterion", _Criterion, value)
        End Set
    End Property
    Private _Criterion As String

    ''' <summary>
    ''' NonCloneable keeps a cloned header from carrying over the original's creator. Because the
    ''' copy is new, OnSaving stamps it on its first save.
    ''' </summary>
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User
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

    ''' <summary>
    ''' The field initializer makes IsActive False for a new header. For a stored header, the loaded
    ''' value replaces it.
    ''' </summary>
    Private _IsActive As Boolean = False
    Public Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsActive", _IsActive, value)
        End Set
    End Property
    ''' <summary>
    ''' The rows collection is hidden in list and lookup views. GetCollection returns the rows
    ''' linked by this association name. Adding a row here sets that row's PricingActionHeader, and
    ''' the name must match the one on PricingActionRows.
    ''' </summary>
    <VisibleInListView(False), VisibleInLookupListView(False)> _
    <Association("PricingActionHeader-PricingActionRows", GetType(PricingActionRows))> _
    Public ReadOnly Property PricingActionRows() As XPCollection(Of PricingActionRows)
        Get
            Return GetCollection(Of PricingActionRows)("PricingActionRows")
        End Get
    End Property

End Class
