' Holds one run of a cash flow statement: the reporting period, the dashboard type, an optional
' company filter and who created it and when. The detail rows are linked through the association
' shared with GLReportCashflowRows.GLReportCashflowHeader, while query statistics are looked up by
' class name and key. A new header gets a default one-year period when it is constructed. The
' creation time and user are stamped on its first save.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo

''' <summary>
''' This rule hides CustomersFrom whenever IsCustomersFrom is True, as every company is then
''' reported. IsCustomersFrom posts immediately, so the rule reacts as soon as the box is ticked.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
<Appearance("Hide CustomersFrom if IsCustomersFrom=True", AppearanceItemType:="ViewItem", TargetItems:="CustomersFrom",
            Criteria:="IsCustomersFrom=True", Visibility:=ViewItemVisibility.Hide)>
Public Class GLReportCashflowHeader
    Inherits BaseObject
    ' Header BO for store runnig Cash flow statements

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs on every commit, but the creation fields are filled only while the object is still new,
    ''' so later saves keep the first values.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GetSQLTime(Session)
            ' The current user is reloaded by its key into this object's own session, because XPO
            ' references must belong to the same session as the object that holds them.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, so loaded headers keep their stored
    ''' period. Both bounds come from the same GetSQLTime value passed through FirstDayOfYear and
    ''' LastDayOfYear.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        FromDate = FirstDayOfYear(GetSQLTime(Session))
        ToDate = LastDayOfYear(GetSQLTime(Session))
    End Sub

    Public Property GLReportDashboardType As eGLReportDashboardType
        Get
            Return _GLReportDashboardType
        End Get
        Set(ByVal value As eGLReportDashboardType)
            SetPropertyValue("GLReportDashboardType", _GLReportDashboardType, value)
        End Set
    End Property
    Dim _GLReportDashboardType As eGLReportDashboardType

    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Dim _CustomersFrom As CustomersFrom

    'Short name of Cash Flow statement
    <RuleRequiredField("GLReportCashflowHeader-ShortName", DefaultContexts.Save)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _ShortName As String

    'First data of period for Cash Flow Statement selection
    Public Property FromDate As Date
        Get
            Return _FromDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("FromDate", _FromDate, value)
        End Set
    End Property
    Dim _FromDate As Date

    'Last data of period for Cash Flow Statement selection
    Public Property ToDate As Date
        Get
            Return _ToDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ToDate", _ToDate, value)
        End Set
    End Property
    Dim _ToDate As Date

    ''' <summary>
    ''' NonCloneable keeps a copied header from inheriting the source's creation time. The copy is
    ''' new, so OnSaving stamps its own time.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Dim _ObjectCreated As Date

    ''' <summary>
    ''' Also excluded from cloning, so the copy gets the saving user rather than the source header's
    ''' user.
    ''' </summary>
    <NonCloneable>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Dim _UserCreated As User

    <ImmediatePostData(True)>
    Public Property IsCustomersFrom As Boolean
        Get
            Return _IsCustomersFrom
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsCustomersFrom", _IsCustomersFrom, value)
        End Set
    End Property
    ''' <summary>
    ''' Starts False, so CustomersFrom is visible on a new header until the box is ticked.
    ''' </summary>
    Dim _IsCustomersFrom As Boolean = False

    ''' <summary>
    ''' The association name must match the one on GLReportCashflowRows, or XPO cannot pair the two
    ''' ends. Rows are hidden in list and lookup views.
    ''' </summary>
    <Association("GLReportCashflowHeader-GLReportCashflowRows", GetType(GLReportCashflowRows)), VisibleInLookupListView(False), VisibleInListView(False)>
    Public ReadOnly Property GLReportCashflowRows As XPCollection(Of GLReportCashflowRows)
        Get
            Return GetCollection(Of GLReportCashflowRows)("GLReportCashflowRows")
        End Get

    End Property

    <VisibleInLookupListView(False), VisibleInListView(False)>
    Public ReadOnly Property QueryStatistics As XPCollection(Of QueryStatistics)
        Get
            ' A fresh collection is built on every read, not through an association. It matches
            ' the literal class name and this Oid, so renaming the class orphans existing
            ' statistics. The empty SortProperty array applies no ordering.
            Return New XPCollection(Of QueryStatistics)(Session, CriteriaOperator.Parse("ObjectName=? and ObjectKey=?", "GLReportCashflowHeader", Oid), New SortProperty(-1) {})
        End Get
    End Property

End Class
