' Defines the header of a trial balance run for one CustomersFrom over a date range, and owns the
' trial balance, open/close, sum and job-number child rows through associations. A new header sets
' its range from GetSQLTime through FirstDayOfYear and LastDayOfYear, stamps its creation time and
' user on its first save, and removes three child collections when it is deleted.
' CreateGLRowsStatictics rebuilds the GLRowsStatistics rows for a master key from the registries
' and invoices that have no GL account. GLRowsStatictics reads those rows back for this header's
' Oid.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering

''' <summary>
''' DeferredDeletion(False) makes XPO delete rows physically instead of marking them. The child
''' deletes in OnDeleting therefore remove the data rather than hide it.
''' </summary>
<DefaultClassOptions(), NavigationItem("FinancialTransactions"), DeferredDeletion(False)>
Public Class TrialBalanceHeader
    Inherits BaseObject

    Private _DateFrom As Date
    Private _DateTo As Date
    Private _CustomersFrom As CustomersFrom
    Private _ShortName As String
    Private _QueryLevel As Int64 = 10
    Private _ObjectCreated As Date
    Private _UserCreated As User
    Private _GLReportDateExecutionMode As eDateExecutionMode = eDateExecutionMode.eHeader
    Private _IsGLOpenClose As Boolean = False

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' Only the first save stamps the creation data, so later edits keep the original time and
        ' user. The user is fetched by key so that the reference comes from this header's own
        ' session.
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GetSQLTime(Session)
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User) _
                    (Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If

    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs for new objects only, not loaded ones, so stored ranges are kept.
        ' GetSQLTime is called once for each bound.
        Me.DateFrom = FirstDayOfYear(GetSQLTime(Session))
        Me.DateTo = LastDayOfYear(GetSQLTime(Session))
    End Sub
    Protected Overrides Sub OnDeleting()
        ' Marks the TrialBalance, TrialBalanceOpenClose and TrialBalanceSum rows for deletion in
        ' the same session, so they go with the header on commit. TrialBalanceJobNumberObjects
        ' rows are not deleted here.
        MyBase.OnDeleting()
        Session.Delete(TrialBalance)
        Session.Delete(TrialBalanceOpenClose)
        Session.Delete(TrialBalanceSum)

    End Sub
    <RuleRequiredField("TrialBalanceHeader-DateFrom", DefaultContexts.Save)>
    Public Property DateFrom As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property
    <RuleRequiredField("TrialBalanceHeader-DateTo", DefaultContexts.Save)>
    Public Property DateTo As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property
    <RuleRequiredField("TrialBalanceHeader-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    <RuleRequiredField("TrialBalanceHeader-ShortName", DefaultContexts.Save)>
    Public Property [ShortName] As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Public Property QueryLevel As Int64
        Get
            Return _QueryLevel
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("QueryLevel", _QueryLevel, value)
        End Set
    End Property
    ''' <summary>
    ''' NonCloneable keeps a copied header from inheriting the original's creation stamp, so
    ''' OnSaving sets fresh values for the copy.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Public Property GLReportDateExecutionMode As eDateExecutionMode
        Get
            Return _GLReportDateExecutionMode
        End Get
        Set(ByVal value As eDateExecutionMode)
            SetPropertyValue("GLReportDateExecutionMode", _GLReportDateExecutionMode, value)
        End Set
    End Property

    <Association("TrialBalanceHeader-TrialBalance", GetType(TrialBalance)),
    VisibleInListView(False)>
    Public ReadOnly Property TrialBalance As XPCollection(Of TrialBalance)
        Get
            Return GetCollection(Of TrialBalance)("TrialBalance")
        End Get

    End Property

    <Association("TrialBalanceHeader-TrialBalanceOpenClose", GetType(TrialBalanceOpenClose)),
   VisibleInListView(False)>
    Public ReadOnly Property TrialBalanceOpenClose As XPCollection(Of TrialBalanceOpenClose)
        Get
            Return GetCollection(Of TrialBalanceOpenClose)("TrialBalanceOpenClose")
        End Get
    End Property


    <Association("TrialBalanceHeader-TrialBalanceSum", GetType(TrialBalanceSum)),
 VisibleInListView(False)>
    Public ReadOnly Property TrialBalanceSum As XPCollection(Of TrialBalanceSum)
        Get
            Return GetCollection(Of TrialBalanceSum)("TrialBalanceSum")
        End Get
    End Property


    <Association("TrialBalanceHeader-TrialBalanceJobNumberObjects", GetType(TrialBalanceJobNumberObjects)),
 VisibleInListView(False)>
    Public ReadOnly Property TrialBalanceJobNumberObjects As XPCollection(Of TrialBalanceJobNumberObjects)
        Get
            Return GetCollection(Of TrialBalanceJobNumberObjects)("TrialBalanceJobNumberObjects")
        End Get
    End Property


    <VisibleInListView(False),
    VisibleInLookupListView(False)>
    Public ReadOnly Property GLRowsStatictics As XPCollection(Of GLRowsStatistics)
        Get
            ' The rows are linked by MasterKey rather than by an association, so each read builds
            ' a new collection filtered on this Oid. An unsaved header gets Nothing instead of a
            ' query.
            If Session.IsNewObject(Me) Then
                Return Nothing
            Else
                Return New XPCollection(Of GLRowsStatistics)(Session, _
                            CriteriaOperator.Parse("MasterKey=?", Oid))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Hidden from list, detail and lookup views, so only code sets it.
    ''' </summary>
    <VisibleInListView(False),
    VisibleInDetailView(False),
    VisibleInLookupListView(False)>
    Public Property IsGLOpenClose As Boolean
        Get
            Return _IsGLOpenClose
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsGLOpenClose", _IsGLOpenClose, value)
        End Set
    End Property

    ''' <summary>
    ''' The parameters _DateFrom, _DateTo and _CustomersFrom shadow the fields with the same names,
    ''' so the method uses only its arguments and not this header's values. _CustomersFrom must not
    ''' be Nothing, because its Oid is read.
    ''' </summary>
    Public Sub CreateGLRowsStatictics(_uow As UnitOfWork,
                                      _DateFrom As Date, _DateTo As Date,
                                      _CustomersFrom As CustomersFrom, _MasterKey As Guid)
        ' Existing rows for the master key are deleted first, so running again with the same key
        ' replaces the set instead of adding duplicates. The delete and the new rows are committed
        ' together at the end.
        Dim _GLRows As New XPCollection(Of GLRowsStatistics)(_uow, _
                           CriteriaOperator.Parse("MasterKey=?", _MasterKey))
        _uow.Delete(_GLRows)

        ' GetDate drops the time of day and Between includes both ends, so a registry executed
        ' late on the DateTo day still matches. Only account-type registries with no F_GLAccounts
        ' that are not storno qualify.
        Dim _Registries As New XPCollection(Of RegistryHeader)(_uow,
                    CriteriaOperator.Parse("CustomersFrom.Oid = ? And GetDate(F_DateExecution) Between(?, ?) And RegistryType.RegistryMainType = 'eAccount' And F_GLAccounts Is Null And IsStorno = False",
                   _CustomersFrom.Oid, _DateFrom.Date, _DateTo.Date))
        For Each _ReHe As RegistryHeader In _Registries
            Dim _NewRow As New GLRowsStatistics(_uow)
            _NewRow.MasterKey = _MasterKey
            _NewRow.RegistryHeader = _ReHe
        Next
        ' An invoice qualifies when its type is not eCustomRate and GLAccounts is null. For
        ' example, three matching registries and two matching invoices produce five rows with the
        ' same MasterKey, each pointing at one document.
        Dim _Invoices As New XPCollection(Of InvoiceHeader)(_uow,
                CriteriaOperator.Parse("InvoiceType.InvoiceTypeBase <> 'eCustomRate' And getdate(DateExecution) Between(?, ?) And CustomersFrom.Oid = ? And GLAccounts Is Null",
                                       _DateFrom.Date, _DateTo.Date, _CustomersFrom.Oid))
        For Each _InH As InvoiceHeader In _Invoices
            Dim _NewRow As New GLRowsStatistics(_uow)
            _NewRow.MasterKey = _MasterKey
            _NewRow.InvoiceHeader = _InH
        Next
        _uow.CommitChanges()
    End Sub

End Class
