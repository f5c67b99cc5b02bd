' Defines a persistent general-ledger card header. It holds a date range, a CustomersFrom, a leaf
' ChartOfAccounts entry for the year of that range, and open/close flags, and it owns GLCardsRows
' and GLCardsRowsPCI through associations. Creation stamps are written once, on the first save,
' and the GLCardsRows go with the header when it is deleted. The read-only collection properties
' build filtered XPCollections each time they are read. GLRowsStatictics reads the
' GLRowsStatistics rows that CreateGLRowsStatictics rebuilds for a MasterKey, so those rows appear
' only after that rebuild has committed.
Imports System.Reflection
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model

''' <summary>
''' DeferredDeletion(False) makes XPO remove records physically instead of marking them. The
''' appearance criterion 1=1 is true for every object, so ObjectCreated and UserCreated are never
''' editable in views. The save rule accepts only a ChartOfAccount whose Children collection is
''' empty. Because SkipNullOrEmptyValues is False, the rule is also evaluated when no account is
''' chosen.
''' </summary>
<DeferredDeletion(False)>
<DefaultClassOptions>
<NavigationItem("FinancialTransactions")>
<Appearance("Disable UserCreated,ObjectCreated-GLCardsHeader", AppearanceItemType:="ViewItem", TargetItems:="ObjectCreated,UserCreated", Criteria:="1=1", Enabled:=False)>
<RuleCriteria("RuleCriteria GLCardsHeader-ChartOfAccounts", DefaultContexts.Save, "ChartOfAccount.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
Public Class GLCardsHeader
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' The base logic runs first. The creation stamp is then written only while the object has
    ''' never been stored, so later saves leave ObjectCreated and UserCreated unchanged.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GetSQLTime(Session)
            ' The current security user is fetched again by its key into this object's Session, so
            ' the stored reference belongs to the same session as the header.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub
    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()
        ' Deletes the GLCardsRows association collection in the same session, so those rows do not
        ' outlive the header they point to.
        Session.Delete(GLCardsRows)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Starts the range on the first day of the current year, built as the text "year/01/01"
        ' and converted by CDate. DateTo takes Now, including the time of day.
        DateFrom = CDate(Year(Now) & "/01/01")
        DateTo = Now
    End Sub

    Private _ShortName As String
    <RuleRequiredField("GLCardsHeader-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _DateFrom As Date
    <RuleRequiredField("GLCardsHeader-DateFrom", DefaultContexts.Save)>
    Public Property DateFrom() As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property
    Private _DateTo As Date
    <RuleRequiredField("GLCardsHeader-DateTo", DefaultContexts.Save)>
    Public Property DateTo() As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("GLCardsHeader-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The lookup offers only accounts whose AccountYear equals the year of DateFrom, so changing
    ''' DateFrom changes which accounts can be picked. The class-level save rule also requires the
    ''' picked account to have no children.
    ''' </summary>
    <DataSourceCriteria("AccountYear=GetYear('@This.DateFrom')")>
    <RuleRequiredField("GLCardsHeader-ChartOfAccount", DefaultContexts.Save)>
    Public Property ChartOfAccount() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("ChartOfAccount", _ChartOfAccounts, value)
        End Set
    End Property
    ''' <summary>
    ''' A new header starts open and not closed. The two flags are stored separately, and nothing in
    ''' this class keeps them opposite to each other.
    ''' </summary>
    Private _IsOpen As Boolean = True
    Public Property IsOpen() As Boolean
        Get
            Return _IsOpen
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsOpen", _IsOpen, value)
        End Set
    End Property
    Private _IsClose As Boolean = False
    Public Property IsClose() As Boolean
        Get
            Return _IsClose
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsClose", _IsClose, value)
        End Set
    End Property
    ''' <summary>
    ''' Association collection that OnDeleting deletes together with the header.
    ''' </summary>
    <Association("GLCardsHeader-GLCardsRows", GetType(GLCardsRows))>
    <VisibleInListView(False)>
    Public ReadOnly Property GLCardsRows As XPCollection(Of GLCardsRows)
        Get
            Return GetCollection(Of GLCardsRows)("GLCardsRows")
        End Get
    End Property
    <Association("GLCardsHeader-GLCardsRowsPCI", GetType(GLCardsRowsPCI))>
    <VisibleInListView(False)>
    Public ReadOnly Property GLCardsRowsPCI As XPCollection(Of GLCardsRowsPCI)
        Get
            Return GetCollection(Of GLCardsRowsPCI)("GLCardsRowsPCI")
        End Get
    End Property
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property GLRowsStatictics As XPCollection(Of GLRowsStatistics)
        Get
            ' A new header has no stored Oid-matched rows yet, so the getter returns Nothing
            ' instead of querying. Otherwise it builds a fresh collection of the GLRowsStatistics
            ' whose MasterKey equals this header's Oid.
            If Session.IsNewObject(Me) Then Return Nothing
            Return New XPCollection(Of GLRowsStatistics)(Session, CriteriaOperator.Parse("MasterKey=?", Oid))
        End Get
    End Property
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property GLCardsRowsPivot As XPCollection(Of GLCardsRows)
        Get
            ' Unlike the GLCardsRows association collection, this builds a new collection on every
            ' read, filtered by the header reference.
            Return New XPCollection(Of GLCardsRows)(Session, CriteriaOperator.Parse("GLCardsHeader=?", Me))
        End Get
    End Property
    Public ReadOnly Property ABRQueryRows As XPCollection(Of ABRQueryRows)
        Get
            ' Same pattern as above: a new collection on each read, matched on the rows'
            ' GLCardsHeader reference.
            Return New XPCollection(Of ABRQueryRows)(Session, CriteriaOperator.Parse("GLCardsHeader=?", Me))
        End Get
    End Property
    Public ReadOnly Property ABRQueryRowsDetail As XPCollection(Of ABRQueryRowsDetail)
        Get
            Return New XPCollection(Of ABRQueryRowsDetail)(Session, CriteriaOperator.Parse("GLCardsHeader=?", Me))
        End Get
    End Property
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property IsCustomersGLParameters As Boolean
        Get
            ' With no account there is nothing to compare against, so the result is False.
            If ChartOfAccount Is Nothing Then Return False
            Dim cl_bol As Boolean = False
            ' Loads every CustomersGLParametersYear in the session and returns True at the first
            ' row whose In, Out or No account has the same Oid as ChartOfAccount. Null references
            ' are skipped. If no row matches, the getter reaches End Get without a Return and
            ' yields the Boolean default, False.
            Dim COGLPy As New XPCollection(Of CustomersGLParametersYear)(Session)
            For Each row As CustomersGLParametersYear In COGLPy
                If Not row.ChartOfAccountsIn Is Nothing Then
                    If row.ChartOfAccountsIn.Oid = ChartOfAccount.Oid Then Return True
                End If
                If Not row.ChartOfAccountsOut Is Nothing Then
                    If row.ChartOfAccountsOut.Oid = ChartOfAccount.Oid Then Return True
                End If
                If Not row.ChartOfAccountsNo Is Nothing Then
                    If row.ChartOfAccountsNo.Oid = ChartOfAccount.Oid Then Return True
                End If
            Next
        End Get
    End Property
    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable keeps the creation stamps out of copies, so a clone gets its own values from
    ''' OnSaving on its first save.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    <NonCloneable>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds the GLRowsStatistics for one MasterKey inside the caller's UnitOfWork. Existing
    ''' rows for that key are deleted, one row is added for each matching RegistryHeader and each
    ''' matching InvoiceHeader, and everything is committed together at the end. The dates,
    ''' CustomersFrom and key come from the parameters, not from this header. _CustomersFrom must
    ''' not be Nothing, because its Oid is read to build both criteria.
    ''' </summary>
    Public Sub CreateGLRowsStatictics(ByVal _uow As UnitOfWork, ByVal _DateFrom As Date, ByVal _DateTo As Date, ByVal _CustomersFrom As CustomersFrom, ByVal _MasterKey As Guid)

        Dim obj_GLRowsStatistics As GLRowsStatistics
        Dim XPCollection_GLRowsStatistics_Del As New XPCollection(Of GLRowsStatistics)(_uow, CriteriaOperator.Parse("MasterKey=?", _MasterKey))
        ' Deleting first makes the method repeatable: running it twice for the same key leaves one
        ' set of rows, not two.
        _uow.Delete(XPCollection_GLRowsStatistics_Del)

        '-----------------------------------------------------------------------------------------------
        Dim XPC_RegistryHeader As New XPCollection(Of RegistryHeader)(_uow, CriteriaOperator.Parse("CustomersFrom.Oid = ? And GetDate(F_DateExecution) Between(?, ?) And RegistryType.RegistryMainType = 'eAccount' And F_GLAccounts Is Null And IsStorno = False", _CustomersFrom.Oid, _DateFrom.Date, _DateTo.Date))
        Dim obj_RegistryHeader As RegistryHeader
        ' A registry header qualifies when it belongs to the given CustomersFrom, has main type
        ' 'eAccount', has no F_GLAccounts, is not storno, and its execution date falls in the
        ' range, both ends included. Example: if DateTo is 14:30 on some day, _DateTo.Date is
        ' midnight of that day. A record executed at 10:00 that day also compares as that midnight
        ' through GetDate, so it is included.
        For Each obj_RegistryHeader In XPC_RegistryHeader
            obj_GLRowsStatistics = New GLRowsStatistics(_uow)
            obj_GLRowsStatistics.MasterKey = _MasterKey
            obj_GLRowsStatistics.RegistryHeader = obj_RegistryHeader
        Next
        '-----------------------------------------------------------------------------------------------
        Dim XPC_InvoiceHeader As New XPCollection(Of InvoiceHeader)(_uow, CriteriaOperator.Parse("InvoiceType.InvoiceTypeBase <> 'eCustomRate' And getdate(DateExecution) Between(?, ?) And CustomersFrom.Oid = ? And GLAccounts Is Null", _DateFrom.Date, _DateTo.Date, _CustomersFrom.Oid))
        Dim obj_InvoiceHeader As InvoiceHeader
        For Each obj_InvoiceHeader In XPC_InvoiceHeader
            obj_GLRowsStatistics = New GLRowsStatistics(_uow)
            obj_GLRowsStatistics.MasterKey = _MasterKey
            obj_GLRowsStatistics.InvoiceHeader = obj_InvoiceHeader
        Next
        '-----------------------------------------------------------------------------------------------
        _uow.CommitChanges()
    End Sub
End Class
