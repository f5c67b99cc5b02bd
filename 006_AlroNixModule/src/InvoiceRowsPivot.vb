' Saved query over InvoiceRows, owned by a user. It holds a CustomersFrom, an optional extra
' criteria string and a ViewMode, and exposes the matching rows as two collections built from the
' same filter. Appearance rules show one of the two according to ViewMode. OnSaving stamps the
' creator and the creation time once. InvoiceRowsPivotUser rows attach further users.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' ViewMode 1 hides the table item and ViewMode 0 hides the pivot item. The third rule hides
''' Criteria from everyone except its creator; a definition with no creator shows Criteria to all.
''' </summary>
<DefaultClassOptions, CreatableItem(False), NavigationItem(False)>
<Appearance("InvoiceRowsPivot - Hide InvoiceRows_Table", AppearanceItemType:="ViewItem", Criteria:="ViewMode in (1)", TargetItems:="InvoiceRows_Table", Visibility:=ViewItemVisibility.Hide)>
<Appearance("InvoiceRowsPivot - Hide InvoiceRows_Pivot", AppearanceItemType:="ViewItem", Criteria:="ViewMode in (0)", TargetItems:="InvoiceRows_Pivot", Visibility:=ViewItemVisibility.Hide)>
<Appearance("InvoiceRowsPivot - Hide Criteria", AppearanceItemType:="ViewItem", Criteria:="UserCreated Is Not Null and UserCreated.Oid <> CurrentUserId()", TargetItems:="Criteria", Visibility:=ViewItemVisibility.Hide)>
Public Class InvoiceRowsPivot
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' Checking UserCreated makes the stamping happen only on the first save, so later saves
        ' keep the original creator and time.
        If Me.UserCreated Is Nothing Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
            ' CurrentUser is fetched again by key in this Session because an XPO reference must
            ' point to an object of the same session.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If


    End Sub

    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("InvoiceRowsPivot-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _ShortName As String
    <RuleRequiredField("InvoiceRowsPivot-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable leaves the stamp out of copies, so a cloned definition has no UserCreated and
    ''' is stamped for whoever saves it.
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

    Private _UserCreated As User
    <NonCloneable>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property


    Private _Criteria As String

    ''' <summary>
    ''' The criteria editor reads the type from ObjectType to offer InvoiceRows members.
    ''' ImmediatePostData posts each edit at once, so the collections rebuild with the new filter.
    ''' </summary>
    <CriteriaOptions("ObjectType"), Size(SizeAttribute.Unlimited), ImmediatePostData>
    Public Property Criteria As String
        Get
            Return _Criteria
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Criteria", _Criteria, value)
        End Set
    End Property

    ''' <summary>
    ''' Always reports InvoiceRows and ignores assignments. The value is not stored and serves only
    ''' the criteria editor.
    ''' </summary>
    <NonPersistent, MemberDesignTimeVisibility(False)>
    Public Property ObjectType() As Type
        Get
            Return GetType(InvoiceRows)
        End Get
        Set(Value As Type)
        End Set
    End Property

    Private _ViewMode As eViewMode
    Public Property ViewMode() As eViewMode
        Get
            Return _ViewMode
        End Get
        Set(value As eViewMode)
            SetPropertyValue("ViewMode", _ViewMode, value)
        End Set
    End Property

    Public ReadOnly Property InvoiceRows_Table As XPCollection(Of InvoiceRows)
        Get
            ' Keeps rows whose header is not soft-deleted, matches this CustomersFrom through the
            ' ? parameter, is no longer editable and has a non-empty DocumentNumber.
            Dim filter As String = "isnull(InvoiceHeader.GCRecord)=True and InvoiceHeader.CustomersFrom=? and InvoiceHeader.IsEditable=False and InvoiceHeader.DocumentNumber !=''"
            If Not String.IsNullOrEmpty(Criteria) Then
                ' The parentheses keep a user criteria such as "A or B" from widening the base
                ' filter: the result is "(base) and (A or B)".
                filter = "(" + filter + ") and (" + Criteria + ")"
            End If
            ' A new collection is built on every read, so it follows the current CustomersFrom and
            ' Criteria.
            Return New XPCollection(Of InvoiceRows)(Session, CriteriaOperator.Parse(filter, CustomersFrom))
        End Get
    End Property

    Public ReadOnly Property InvoiceRows_Pivot As XPCollection(Of InvoiceRows)
        Get
            Dim filter As String = "isnull(InvoiceHeader.GCRecord)=True and InvoiceHeader.CustomersFrom=? and InvoiceHeader.IsEditable=False and InvoiceHeader.DocumentNumber !=''"
            If Not String.IsNullOrEmpty(Criteria) Then
                filter = "(" + filter + ") and (" + Criteria + ")"
            End If
            Return New XPCollection(Of InvoiceRows)(Session, CriteriaOperator.Parse(filter, CustomersFrom))
        End Get
    End Property

    <Association("InvoiceRowsPivot-InvoiceRowsPivotUser", GetType(InvoiceRowsPivotUser)), VisibleInListView(False)> _
<VisibleInLookupListView(False)>
    Public ReadOnly Property InvoiceRowsPivotUser As XPCollection(Of InvoiceRowsPivotUser)
        Get
            Return GetCollection(Of InvoiceRowsPivotUser)("InvoiceRowsPivotUser")
        End Get
    End Property

End Class
