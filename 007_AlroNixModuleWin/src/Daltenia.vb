' Persistent XPO record that configures a Daltenia import under the SQL Imports navigation group:
' the source customer list, a short name, an Excel file, a cost holder, and the cash and ATM
' customers. The first save stamps the creation time and the creating user. Appearance rules keep
' those two stamps read-only, and NonCloneable keeps them out of copies. Read-only collection
' properties run a new query on each access to show linked GL accounts and the name parameter
' rows.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System.ComponentModel


''' <summary>
''' Both appearance rules use the criterion 1=1, which is true for every record, so UserCreated and
''' ObjectCreated appear disabled in every view and OnSaving is left to fill them.
''' </summary>
<DefaultClassOptions(), NavigationItem("SQL Imports")> _
<Appearance("Disable UserCreated-Daltenia", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
<Appearance("Disable ObjectCreated-Daltenia", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
Public Class Daltenia
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only until the first commit, so the creation stamps are written once
        ' and later saves keep them.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GetSQLTime(Session)
            ' CurrentUser belongs to the security system's session. Fetching it again by key gives
            ' an instance owned by this record's Session, which XPO needs before the user can be
            ' stored in a reference property.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' A save fails validation while this is empty. The same save-context rule guards
    ''' Customers_Cash and Customers_ATM below.
    ''' </summary>
    <RuleRequiredField("Daltenia-CustomersFrom", DefaultContexts.Save)> _
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property


    Private _ObjectCreated As DateTime
    ''' <summary>
    ''' NonCloneable keeps this stamp and UserCreated out of clones, so a copied record gets its own
    ''' values on its first save.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable()> _
    Public Property UserCreated As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ExcelFile As FileData
    Public Property ExcelFile As FileData
        Get
            Return _ExcelFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("ExcelFile", _ExcelFile, value)
        End Set
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property GLAccounts As XPCollection(Of GLAccounts)
        Get
            ' Each read builds a new collection of GL accounts whose ImportedOther equals this
            ' record's Oid. Nothing is cached between reads.
            Return New XPCollection(Of GLAccounts)(Session, CriteriaOperator.Parse("ImportedOther=?", Oid))
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property InvoiceNameParameters As XPCollection(Of InvoiceNameParameters)
        Get
            ' The criterion does not refer to this record, so every Daltenia record lists the same
            ' rows.
            Return New XPCollection(Of InvoiceNameParameters)(Session, CriteriaOperator.Parse("PHImportType=1"))
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property CustomerNameParameters As XPCollection(Of CustomerNameParameters)
        Get
            ' This is the same record-independent filter as InvoiceNameParameters, and it is
            ' rebuilt on every read.
            Return New XPCollection(Of CustomerNameParameters)(Session, CriteriaOperator.Parse("PHImportType=1"))
        End Get
    End Property

    Private _CostHolder As CostHolder
    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property

    Private _Customers_Cash As Customers
    <RuleRequiredField("Daltenia-Customers_Cash", DefaultContexts.Save)> _
    Public Property Customers_Cash As Customers
        Get
            Return _Customers_Cash
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers_Cash", _Customers_Cash, value)
        End Set
    End Property

    Private _Customers_ATM As Customers
    <RuleRequiredField("Daltenia-Customers_ATM", DefaultContexts.Save)> _
    Public Property Customers_ATM As Customers
        Get
            Return _Customers_ATM
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers_ATM", _Customers_ATM, value)
        End Set
    End Property

End Class
