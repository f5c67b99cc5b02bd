' Persistent XPO header of one VAT report: the period and VAT dates, the customer source, the
' OnlyVAT switch, the input and output totals, and the collections that own its child rows. Saving
' goes through OnSaving, which stamps the creator once and recomputes DifferenceAmount from the
' two totals, so the totals must be set before the save for the difference to match them.
' Validation rules check the header fields in the aGenerateVATReport_Contexts context as well as
' on save. Appearance rules pick between the aVATClose and aVATCloseBack actions by the value of
' Closed.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' The creation fields are always read-only, since 1=1 is always true. Closed is a non-null
''' Boolean, so exactly one of aVATClose and aVATCloseBack is visible at any time.
''' </summary>
<DefaultClassOptions(), NavigationItem("FinancialTransactions"), ImageName("BO_Report"), DeferredDeletion(False),
    Appearance("Disable UserCreated,ObjectCreated-VATReport", AppearanceItemType:="ViewItem", TargetItems:="ObjectCreated,UserCreated", Enabled:=False, Criteria:="1=1"),
    Appearance("Hide aVATClose when Closed", AppearanceItemType:="Action", TargetItems:="aVATClose", Visibility:=ViewItemVisibility.Hide, Criteria:="Closed = True"),
    Appearance("Hide aVATCloseBack when not Closed", AppearanceItemType:="Action", TargetItems:="aVATCloseBack", Visibility:=ViewItemVisibility.Hide, Criteria:="Closed != True")>
Public Class VATReport
    Inherits BaseObject

    Private _ShortName As String
    Private _DateFrom As Date
    Private _DateTo As Date
    Private _DateVAT As Date
    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' New reports start with OnlyVAT switched on.
    ''' </summary>
    Private _OnlyVAT As Boolean = True
    ''' <summary>
    ''' Stored totals. Nothing in this class sums them from VATReportDetail or VATReportGroup rows,
    ''' so they hold whatever the code that fills the report assigned.
    ''' </summary>
    Private _TotalAmountIn As Double
    Private _TotalAmountOut As Double
    Private _DifferenceAmount As Double
    ''' <summary>
    ''' Written only by OnSaving on the first save, and shown read-only by the appearance rule on
    ''' the class.
    ''' </summary>
    Private _ObjectCreated As Date
    Private _UserCreated As User
    Private _GLClosingTime As GLClosingTime
    ''' <summary>
    ''' Starts False, so a new report shows aVATClose and hides aVATCloseBack until Closed is set.
    ''' </summary>
    Private _Closed As Boolean = False

    ''' <summary>
    ''' Standard XPO constructor. OnSaving later uses this same session to read the time, to check
    ''' whether the object is new and to load the current user.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs on every save of this object. The stamp and the difference are written here rather than
    ''' in the setters, so they reflect the values at the moment of saving.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Creation time and user are stamped only on the first save.
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GetSQLTime(Session)
            ' The current user is looked up again by its key in this report's own session, because
            ' XPO does not allow a reference to an object that belongs to a different session.
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User) _
                    (Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        ' Recomputed on every save, so any value set directly is overwritten. For example,
        ' TotalAmountOut 1200 and TotalAmountIn 800 give 400. The result is negative when input
        ' exceeds output.
        DifferenceAmount = TotalAmountOut - TotalAmountIn

    End Sub
    ''' <summary>
    ''' ShortName and the three dates are checked both in aGenerateVATReport_Contexts and on save.
    ''' CustomersFrom is checked only on save.
    ''' </summary>
    <RuleRequiredField("VATReport-ShortName", "aGenerateVATReport_Contexts"),
    RuleRequiredField("VATReport-ShortName-Save", DefaultContexts.Save)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue stores the value and raises the change notification that XPO uses
            ' to mark the object as modified. Every property below uses the same pattern.
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    <RuleRequiredField("VATReport-DateFrom", "aGenerateVATReport_Contexts"),
    RuleRequiredField("VATReport-DateFrom-Save", DefaultContexts.Save)>
    Public Property DateFrom As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property
    <RuleRequiredField("VATReport-DateTo", "aGenerateVATReport_Contexts"),
    RuleRequiredField("VATReport-DateTo-Save", DefaultContexts.Save)>
    Public Property DateTo As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property
    <RuleRequiredField("VATReport-DateVAT", "aGenerateVATReport_Contexts"),
    RuleRequiredField("VATReport-DateVAT-Save", DefaultContexts.Save)>
    Public Property DateVAT As Date
        Get
            Return _DateVAT
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateVAT", _DateVAT, value)
        End Set
    End Property
    <RuleRequiredField("VATReport-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' The True default comes from the field initializer. It is replaced by the stored value when
    ''' an existing report is loaded.
    ''' </summary>
    Public Property OnlyVAT As Boolean
        Get
            Return _OnlyVAT
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("OnlyVAT", _OnlyVAT, value)
        End Set
    End Property

    ''' <summary>
    ''' Set from outside, then subtracted in OnSaving: TotalAmountOut minus TotalAmountIn gives
    ''' DifferenceAmount.
    ''' </summary>
    Public Property TotalAmountIn As Double
        Get
            Return _TotalAmountIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalAmountIn", _TotalAmountIn, value)
        End Set
    End Property
    Public Property TotalAmountOut As Double
        Get
            Return _TotalAmountOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalAmountOut", _TotalAmountOut, value)
        End Set
    End Property
    ''' <summary>
    ''' This value is stale between a change of TotalAmountIn or TotalAmountOut and the next save,
    ''' because only OnSaving recomputes it.
    ''' </summary>
    Public Property DifferenceAmount As Double
        Get
            Return _DifferenceAmount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DifferenceAmount", _DifferenceAmount, value)
        End Set
    End Property

    ''' <summary>
    ''' NonCloneable keeps the creation stamp from being copied when the object is cloned, so a
    ''' clone receives its own stamp on its first save.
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

    ''' <summary>
    ''' Hidden from the UI. It is still persisted and can be set by code.
    ''' </summary>
    <Browsable(False)>
    Public Property GLClosingTime As GLClosingTime
        Get
            Return _GLClosingTime
        End Get
        Set(ByVal value As GLClosingTime)
            SetPropertyValue("GLClosingTime", _GLClosingTime, value)
        End Set
    End Property
    ''' <summary>
    ''' Read by the two Action appearance rules on the class. The Criteria "Closed = True" and
    ''' "Closed != True" between them cover both Boolean values.
    ''' </summary>
    Public Property Closed As Boolean
        Get
            Return _Closed
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Closed", _Closed, value)
        End Set
    End Property

    ''' <summary>
    ''' The Aggregated collections below are edited inside the report and deleted with it.
    ''' </summary>
    <Association("VATReport-VATReportGroup", GetType(VATReportGroup)),
    Aggregated,
    VisibleInListView(False)>
    Public ReadOnly Property VATReportGroup As XPCollection(Of VATReportGroup)
        Get
            ' GetCollection takes the property name. The string must equal the property name, and
            ' the attribute's association name must equal the one on VATReportGroup.VATReport.
            Return GetCollection(Of VATReportGroup)("VATReportGroup")
        End Get
    End Property


    <Association("VATReport-VATReportDetail", GetType(VATReportDetail)),
    Aggregated,
    VisibleInListView(False)>
    Public ReadOnly Property VATReportDetail As XPCollection(Of VATReportDetail)
        Get
            ' Paired with VATReportDetail.VATReport. Rows set to point at this report appear here.
            Return GetCollection(Of VATReportDetail)("VATReportDetail")
        End Get
    End Property

    <Association("VATReport-VATReportGroupCustomers2M", GetType(VATReportGroupCustomers2M)),
    Aggregated,
    VisibleInListView(False)>
    Public ReadOnly Property VATReportGroupCustomers2M As XPCollection(Of VATReportGroupCustomers2M)
        Get
            ' Same pattern as the other Aggregated collections. It is hidden from list views, so
            ' it shows only in the detail view.
            Return GetCollection(Of VATReportGroupCustomers2M)("VATReportGroupCustomers2M")
        End Get
    End Property

    <Association("VATReport-VATReportNoPayDetail", GetType(VATReportNoPayDetail)),
    Aggregated,
    VisibleInListView(False)>
    Public ReadOnly Property VATReportNoPayDetail As XPCollection(Of VATReportNoPayDetail)
        Get
            Return GetCollection(Of VATReportNoPayDetail)("VATReportNoPayDetail")
        End Get
    End Property

    <Association("VATReport-VATReportFileAttachment", GetType(VATReportFileAttachment)),
    Aggregated,
    VisibleInListView(False)>
    Public ReadOnly Property VATReportFileAttachment As XPCollection(Of VATReportFileAttachment)
        Get
            Return GetCollection(Of VATReportFileAttachment)("VATReportFileAttachment")
        End Get
    End Property

    ''' <summary>
    ''' VATReport07 and VATReport08 are not Aggregated. Deleting the report does not delete their
    ''' rows through these associations.
    ''' </summary>
    <Association("VATReport-VATReport07", GetType(VATReport07))>
    Public ReadOnly Property VATReport07 As XPCollection(Of VATReport07)
        Get
            ' Without Aggregated, these rows are edited as separate objects and not as parts of
            ' the report.
            Return GetCollection(Of VATReport07)("VATReport07")
        End Get
    End Property

    <Association("VATReport-VATReport08", GetType(VATReport08))>
    Public ReadOnly Property VATReport08 As XPCollection(Of VATReport08)
        Get
            ' Pairs with a VATReport reference on VATReport08 under the association name
            ' "VATReport-VATReport08". The two names must stay identical.
            Return GetCollection(Of VATReport08)("VATReport08")
        End Get
    End Property
End Class
