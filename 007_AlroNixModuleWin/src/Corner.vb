' Persistent XPO business object, listed under the "SQL Imports" navigation group, that links a
' customer source, two customer records (cash and ATM), a cost holder and an uploaded Excel file.
' On its first save it stamps the creation time and the creating user. The two appearance rules
' keep those audit fields read-only in every view, because their criterion "1=1" is always true.
' The save rules block a commit while CustomersFrom, Customers_Cash or Customers_ATM is empty. The
' read-only collections are not stored associations: each read builds them with a new query.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

Imports DevExpress.Xpo.Metadata
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp
Imports System.ComponentModel

<DefaultClassOptions, NavigationItem("SQL Imports")> _
<Appearance("Disable UserCreated-Corner", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
<Appearance("Disable ObjectCreated-Corner", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
Public Class Corner
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs on every save, but the early exit limits stamping to the first commit of a new object,
    ''' so later edits keep the original time and user.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If (Not (Session.IsNewObject(Me))) Then Exit Sub

        ObjectCreated = GeneralFunction.GetSQLTime(Session)

        ' The current user is fetched again by key inside this object's own session, because XPO
        ' only lets a persistent reference point to an object loaded in the same session.
        UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("Corner-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    ''' <summary>
    ''' Marked non-cloneable, like UserCreated, so a copied Corner starts without audit data and
    ''' gets its own stamps when OnSaving sees it as new.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ExcelFile As FileData
    Public Property ExcelFile() As FileData
        Get
            Return _ExcelFile
        End Get
        Set(value As FileData)
            SetPropertyValue("ExcelFile", _ExcelFile, value)
        End Set
    End Property

    Private _ExcelCorner As String
    ''' <summary>
    ''' Size(-1) maps the column to text of unlimited length instead of the default string size.
    ''' </summary>
    <Size(-1)>
    Public Property ExcelCorner As String
        Get
            Return _ExcelCorner
        End Get
        Set(value As String)
            SetPropertyValue("ExcelCorner", _ExcelCorner, value)

        End Set

    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property GLAccounts As XPCollection(Of GLAccounts)
        Get
            ' Each read builds a new collection holding only the GLAccounts whose ImportedOther
            ' equals this object's Oid.
            Return New XPCollection(Of GLAccounts)(Session, CriteriaOperator.Parse("ImportedOther=?", Oid))
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property InvoiceNameParameters As XPCollection(Of InvoiceNameParameters)
        Get
            ' The filter does not refer to this object, so every Corner shows the same
            ' InvoiceNameParameters with PHImportType 0. CustomerNameParameters below works the
            ' same way.
            Return New XPCollection(Of InvoiceNameParameters)(Session, CriteriaOperator.Parse("PHImportType=0"))
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property CustomerNameParameters As XPCollection(Of CustomerNameParameters)
        Get
            Return New XPCollection(Of CustomerNameParameters)(Session, CriteriaOperator.Parse("PHImportType=0"))
        End Get
    End Property

    Private _CostHolder As CostHolder
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
        End Set
    End Property

    Private _Customers_Cash As Customers
    <RuleRequiredField("Corner-Customers_Cash", DefaultContexts.Save)>
    Public Property Customers_Cash() As Customers
        Get
            Return _Customers_Cash
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers_Cash", _Customers_Cash, value)
        End Set
    End Property

    Private _Customers_ATM As Customers
    <RuleRequiredField("Corner-Customers_ATM", DefaultContexts.Save)>
    Public Property Customers_ATM() As Customers
        Get
            Return _Customers_ATM
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers_ATM", _Customers_ATM, value)
        End Set
    End Property

End Class
