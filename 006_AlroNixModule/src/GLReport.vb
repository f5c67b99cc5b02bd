' Holds a saved general ledger report definition as a persistent XPO object: its report type,
' group names, date range, document-kind flags, state, owner and execution mode, plus child
' collections of rows, customer filters, chart-of-accounts entries and permitted users. The
' class-level appearance rules read ReportType, IsCustomersFrom, IsPublic and the computed
' InPublic to hide or disable editors in the XAF views. New objects get defaults in
' AfterConstruction. The first save stamps the creation time and user. Deletion first removes
' dependent rows with direct SQL whose quoting depends on GeneralFunction.GLOBAL_SQLType.
Imports System
Imports System.Linq
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.ConditionalAppearance


''' <summary>
''' Criteria "1=1" is always true, so the audit fields and QueryStatistics are read-only in every
''' view. The Criteria editor is shown only for GeneralLedger reports, while the cost holder rows
''' are hidden for them. When InPublic is true, most parameter editors are hidden and the customer
''' and account lists are disabled.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(false)> _
<ImageName("BO_Report")> _
<DeferredDeletion(False)> _
<Appearance("Disable UserCreated,ObjectCreated-GLReport", AppearanceItemType:="ViewItem", TargetItems:="ObjectCreated;UserCreated;QueryStatistics", Enabled:=False, Criteria:="1=1")> _
<Appearance("Hide properties when ReportType=0", AppearanceItemType:="ViewItem", TargetItems:="IsInvoice;IsRegistry;IsContract", Context:="DetailView", Criteria:="ReportType=0", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide GLReportRowsCostHolder", AppearanceItemType:="ViewItem", TargetItems:="GLReportRowsCostHolder", Context:="DetailView", Criteria:="ReportType='GeneralLedger'", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide Criteria", AppearanceItemType:="ViewItem", TargetItems:="Criteria", Context:="DetailView", Criteria:="ReportType != 'GeneralLedger'", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide GLReport CustomersFrom", AppearanceItemType:="ViewItem", TargetItems:="CustomersFrom", Context:="DetailView", Criteria:="IsCustomersFrom=True", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide TabFilter", AppearanceItemType:="AppearanceItemType.LayoutItem", TargetItems:="@TabFilter", Context:="DetailView", Criteria:="IsPublic=True", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide parameters when InPublic", AppearanceItemType:="ViewItem", TargetItems:="GLReportCustomersFrom;GLReportChartOfAccounts;GLReportUsers;GLReportDateExecutionMode;CustomersFrom;GLReportDashboardType;ReportType;GroupName1;GroupName2;ShortName;ObjectCreated;UserCreated;IsInvoice;IsRegistry;IsContract;IsCustomersFrom;GLReportState;GLReportOwner", Context:="DetailView", Criteria:="InPublic=True", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable dates when InPublic", AppearanceItemType:="ViewItem", TargetItems:="GLReportCustomersFrom;GLReportChartOfAccounts", Enabled:=False, Criteria:="InPublic=True")> _
Public Class GLReport
    Inherits BaseObject

#Region "Constructor"
    ' Methods
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO calls AfterConstruction only when a new object is created, not when one is loaded, so
    ''' these defaults never overwrite stored values.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.IsContract = True
        Me.IsInvoice = True
        Me.IsRegistry = True
        ' Both bounds come from the time GeneralFunction.GetSQLTime returns for this session, not
        ' from the local clock, so the default range is the year that time falls in.
        Me.FromDate = GeneralFunction.FirstDayOfYear(GeneralFunction.GetSQLTime(Me.Session))
        Me.ToDate = GeneralFunction.LastDayOfYear(GeneralFunction.GetSQLTime(Me.Session))
    End Sub
    ''' <summary>
    ''' IsNewObject is true only until the object is first committed, so the audit fields are set
    ''' once and later saves leave them unchanged.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Me.Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current security user is reloaded by key into this object's session, because XPO
            ' references must belong to the same session as the referring object.
            UserCreated = Me.Session.GetObjectByKey(Of User)(Me.Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If
    End Sub
    ''' <summary>
    ''' These child rows are removed with direct SQL statements, not through XPO objects, so no
    ''' per-object deletion logic runs for them. With DeferredDeletion(False) the report row itself
    ''' is physically deleted rather than only marked.
    ''' </summary>
    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()
        ' PostgreSQL folds unquoted identifiers to lowercase, so its branch wraps the mixed-case
        ' table and column names in double quotes. The other branch leaves them bare.
        Select Case GeneralFunction.GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                ' Oid.ToString gives the Guid in its hyphenated text form, which is compared as a
                ' string literal against the GLReport foreign key column.
                Me.Session.ExecuteNonQuery("delete from ""GLReportRowsCostHolder"" where ""GLReport""='" & Me.Oid.ToString & "'")
                Me.Session.ExecuteNonQuery("delete from ""GLReportRows"" where ""GLReport""='" & Me.Oid.ToString & "'")
                Me.Session.ExecuteNonQuery("delete from ""GLReportCustomersFrom"" where ""GLReport""='" & Me.Oid.ToString & "'")
                Me.Session.ExecuteNonQuery("delete from ""GLReportChartOfAccounts"" where ""GLReport""='" & Me.Oid.ToString & "'")
            Case Else
                Me.Session.ExecuteNonQuery("delete from GLReportRowsCostHolder where GLReport='" & Me.Oid.ToString & "'")
                Me.Session.ExecuteNonQuery("delete from GLReportRows where GLReport='" & Me.Oid.ToString & "'")
                Me.Session.ExecuteNonQuery("delete from GLReportCustomersFrom where GLReport='" & Me.Oid.ToString & "'")
                Me.Session.ExecuteNonQuery("delete from GLReportChartOfAccounts where GLReport='" & Me.Oid.ToString & "'")
        End Select
    End Sub
#End Region

#Region "Properties"

    Private _GLReportDashboardType As eGLReportDashboardType
    Public Property GLReportDashboardType() As eGLReportDashboardType
        Get
            Return _GLReportDashboardType
        End Get
        Set(ByVal Value As eGLReportDashboardType)
            SetPropertyValue("GLReportDashboardType", _GLReportDashboardType, Value)
        End Set
    End Property
    Private _ReportType As eGLReportType
    ''' <summary>
    ''' ImmediatePostData sends the new value at once, so the appearance rules keyed on ReportType
    ''' re-evaluate while the user is still editing.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property ReportType() As eGLReportType
        Get
            Return _ReportType
        End Get
        Set(ByVal Value As eGLReportType)
            SetPropertyValue("ReportType", _ReportType, Value)
        End Set
    End Property

    Private _GroupName1 As String
    Public Property GroupName1() As String
        Get
            Return _GroupName1
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("GroupName1", _GroupName1, Value)
        End Set
    End Property

    Private _GroupName2 As String
    Public Property GroupName2() As String
        Get
            Return _GroupName2
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("GroupName2", _GroupName2, Value)
        End Set
    End Property

    Private _ShortName As String
    ''' <summary>
    ''' Saving is rejected by validation while ShortName is empty.
    ''' </summary>
    <RuleRequiredField("GLReport-ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property

    Private _FromDate As DateTime
    Public Property FromDate() As DateTime
        Get
            Return _FromDate
        End Get
        Set(ByVal Value As DateTime)
            SetPropertyValue("FromDate", _FromDate, Value)
        End Set
    End Property

    Private _ToDate As DateTime
    Public Property ToDate() As DateTime
        Get
            Return _ToDate
        End Get
        Set(ByVal Value As DateTime)
            SetPropertyValue("ToDate", _ToDate, Value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal Value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, Value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    ''' <summary>
    ''' NonCloneable keeps a cloned report from inheriting the creation stamp. The clone gets its
    ''' own stamp when OnSaving first runs for it.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal Value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, Value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal Value As User)
            SetPropertyValue("UserCreated", _UserCreated, Value)
        End Set
    End Property

    ''' <summary>
    ''' AfterConstruction also sets this flag and the next two to True, so new reports start with
    ''' all three document kinds included.
    ''' </summary>
    Private _IsInvoice As Boolean = True
    Public Property IsInvoice() As Boolean
        Get
            Return _IsInvoice
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("IsInvoice", _IsInvoice, Value)
        End Set
    End Property

    Private _IsRegistry As Boolean = True
    Public Property IsRegistry() As Boolean
        Get
            Return _IsRegistry
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("IsRegistry", _IsRegistry, Value)
        End Set
    End Property

    Private _IsContract As Boolean = True
    Public Property IsContract() As Boolean
        Get
            Return _IsContract
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("IsContract", _IsContract, Value)
        End Set
    End Property

    Private _IsCustomersFrom As Boolean = False
    ''' <summary>
    ''' Posting the value immediately lets the rule that hides CustomersFrom react as soon as the
    ''' checkbox changes.
    ''' </summary>
    <ImmediatePostData(True)> _
    Public Property IsCustomersFrom() As Boolean
        Get
            Return _IsCustomersFrom
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("IsCustomersFrom", _IsCustomersFrom, Value)
        End Set
    End Property

    Private _VariantSelectedItemID As String
    ''' <summary>
    ''' Browsable(False) hides this value from views; it is only read and written in code.
    ''' </summary>
    <Browsable(False)> _
    Public Property VariantSelectedItemID() As String
        Get
            Return _VariantSelectedItemID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("VariantSelectedItemID", _VariantSelectedItemID, Value)
        End Set
    End Property

    ''' <summary>
    ''' New reports start as eInProgress, private, with eHeader date execution mode. Loaded objects
    ''' take the stored values.
    ''' </summary>
    Private _GLReportState As eGLReportState = eGLReportState.eInProgress
    Public Property GLReportState() As eGLReportState
        Get
            Return _GLReportState
        End Get
        Set(ByVal Value As eGLReportState)
            SetPropertyValue("GLReportState", _GLReportState, Value)
        End Set
    End Property

    Private _GLReportOwner As eGLReportOwner = eGLReportOwner.ePrivate
    Public Property GLReportOwner() As eGLReportOwner
        Get
            Return _GLReportOwner
        End Get
        Set(ByVal Value As eGLReportOwner)
            SetPropertyValue("GLReportOwner", _GLReportOwner, Value)
        End Set
    End Property

    Private _GLReportDateExecutionMode As eDateExecutionMode = eDateExecutionMode.eHeader
    Public Property GLReportDateExecutionMode() As eDateExecutionMode
        Get
            Return _GLReportDateExecutionMode
        End Get
        Set(ByVal Value As eDateExecutionMode)
            SetPropertyValue("GLReportDateExecutionMode", _GLReportDateExecutionMode, Value)
        End Set
    End Property

    Private _Criteria As String
    ''' <summary>
    ''' CriteriaOptions points the criteria editor at the ObjectType property, so the filter is
    ''' built against GLRows members. Size(-1) stores the text without a length limit.
    ''' </summary>
    <CriteriaOptions("ObjectType")> _
    <Size(-1)> _
    Public Property Criteria() As String
        Get
            Return _Criteria
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Criteria", _Criteria, Value)
        End Set
    End Property
    ''' <summary>
    ''' NonPersistent and always returns GLRows. The setter ignores its value, so only the editor's
    ''' need for a type is served.
    ''' </summary>
    <NonPersistent()> _
    <MemberDesignTimeVisibility(False)> _
    Public Property ObjectType() As Type
        Get
            Return GetType(GLRows)
        End Get
        Set(ByVal value As Type)
        End Set
    End Property

    ''' <summary>
    ''' True means the current user neither created the report nor appears in GLReportUsers. For
    ''' example, if user A created it and user B is listed, InPublic is False for A and B and True
    ''' for any other user C.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property InPublic() As Boolean
        Get
            ' An unsaved report has no stored creator or user list yet, so it is never treated as
            ' public.
            If Me.Session.IsNewObject(Me) Then Return False
            Dim CurrentUser As User = Me.Session.GetObjectByKey(Of User)(Me.Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
            Dim ReturnValue As Boolean = True
            ' Every entry is scanned without stopping early. Any match clears the flag.
            For Each ReportUser As GLReportUsers In Me.GLReportUsers
                If ReportUser.User.Oid = CurrentUser.Oid Then ReturnValue = False
            Next
            ' Reads the backing field set in OnSaving, which for a saved report holds the user who
            ' first saved it.
            If _UserCreated.Oid = CurrentUser.Oid Then ReturnValue = False
            Return ReturnValue
        End Get
    End Property
#End Region

#Region "Collection"
    ''' <summary>
    ''' GetCollection returns the association collection that XPO keeps for this object, so changes
    ''' made through it are committed with the report.
    ''' </summary>
    <Association("GLReport-GLReportRows", GetType(GLReportRows))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property GLReportRows() As XPCollection(Of GLReportRows)
        Get
            Return GetCollection(Of GLReportRows)("GLReportRows")
        End Get
    End Property
    ''' <summary>
    ''' This is not an association. Each access builds a new collection filtered by GLReport, so
    ''' items added to one instance are not seen by the next.
    ''' </summary>
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property GLReportRowsCostHolder() As XPCollection(Of GLReportRowsCostHolder)
        Get
            Return New XPCollection(Of GLReportRowsCostHolder)(Me.Session, CriteriaOperator.Parse("GLReport=?", Me))
        End Get
    End Property
    <Association("GLReport-GLReportCustomersFrom", GetType(GLReportCustomersFrom))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property GLReportCustomersFrom() As XPCollection(Of GLReportCustomersFrom)
        Get
            Return GetCollection(Of GLReportCustomersFrom)("GLReportCustomersFrom")
        End Get
    End Property
    <Association("GLReport-GLReportChartOfAccounts", GetType(GLReportChartOfAccounts))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property GLReportChartOfAccounts() As XPCollection(Of GLReportChartOfAccounts)
        Get
            Return GetCollection(Of GLReportChartOfAccounts)("GLReportChartOfAccounts")
        End Get
    End Property
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property QueryStatistics() As XPCollection(Of QueryStatistics)
        Get
            ' Statistics rows are matched by the literal name "GLReport" and this object's Oid,
            ' not by a foreign key. A new collection is built on each access.
            Return New XPCollection(Of QueryStatistics)(Me.Session, CriteriaOperator.Parse("ObjectName=? and ObjectKey=?", "GLReport", Me.Oid))
        End Get
    End Property
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
   <Association("GLReport-GLReportUsers", GetType(GLReportUsers))> _
   Public ReadOnly Property GLReportUsers() As XPCollection(Of GLReportUsers)
        Get
            Return GetCollection(Of GLReportUsers)("GLReportUsers")
        End Get
    End Property
#End Region


End Class
