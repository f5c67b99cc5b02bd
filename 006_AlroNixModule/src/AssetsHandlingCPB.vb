' Gathers the inputs for recording a handling step against one customer and shows that customer's
' related records next to them. AfterConstruction seeds the conversation type and the deadline.
' The user then picks Customers and fills the row_ fields. The three read-only collections are
' rebuilt on every get from the current Customers value, so changing the customer changes what
' they return on the next read. The class is non-persistent and cannot be created or reached from
' navigation, so instances exist only when code builds them.
Imports AlroNix.[Module]
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class AssetsHandlingCPB
    Inherits BaseObject

    ''' <summary>
    ''' The selected customer. Every collection below filters on it.
    ''' </summary>
    Private _Customers As Customers

    Private _row_NoteCustomers As String
    Private _row_NotePrivate As String
    Private _row_DateDeadline As Date
    Private _row_Amount As Double = 0
    Private _row_AmountPercent As Double
    Private _row_ConversationType As eConversationType

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' New instances start with no conversation type chosen. The deadline is set from
        ' GetSQLTime for this session rather than from the local Now.
        row_ConversationType = eConversationType.eNotset
        row_DateDeadline = GetSQLTime(Session)

    End Sub

    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    <NonPersistent(), Size(SizeAttribute.Unlimited)>
    Public Property row_NoteCustomers() As String
        Get
            Return _row_NoteCustomers
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_NoteCustomers", _row_NoteCustomers, value)
        End Set
    End Property

    <NonPersistent(), Size(SizeAttribute.Unlimited)>
    Public Property row_NotePrivate() As String
        Get
            Return _row_NotePrivate
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_NotePrivate", _row_NotePrivate, value)
        End Set
    End Property
    Public Property row_DateDeadline() As Date
        Get
            Return _row_DateDeadline
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("row_DateDeadline", _row_DateDeadline, value)
        End Set
    End Property
    Public Property row_Amount() As Double
        Get
            Return _row_Amount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_Amount", _row_Amount, value)
        End Set
    End Property
    Public Property row_AmountPercent() As Double
        Get
            Return _row_AmountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_AmountPercent", _row_AmountPercent, value)
        End Set
    End Property
    Public Property row_ConversationType() As eConversationType
        Get
            Return _row_ConversationType
        End Get
        Set(ByVal value As eConversationType)
            SetPropertyValue("row_ConversationType", _row_ConversationType, value)
        End Set
    End Property
#Region "List CPBActivity"
    ''' <summary>
    ''' Each read returns a new collection object filtered by the current Customers.
    ''' </summary>
    <VisibleInLookupListView(False), VisibleInListView(False)>
    Public ReadOnly Property AssetsHandlingCPBActivity() As XPCollection(Of AssetsHandlingCPBActivity)
        Get
            Dim f As String = "Customers=?"
            Return New XPCollection(Of AssetsHandlingCPBActivity)(Session, CriteriaOperator.Parse(f, Customers))
        End Get
    End Property
#End Region

    <VisibleInListView(False), VisibleInLookupListView(False)>
    Public ReadOnly Property PCIGroup() As XPCollection(Of PCIGroup)
        Get
            ' The ? placeholders are filled in argument order: the current time first, then the
            ' customer. A row qualifies when its invoice exists and is not storno, PartnerType is
            ' 0, the pay mode is a transfer or continuous one, AmountHUF_Account exceeds 1000, and
            ' the payment date is before today and before DateLastConnected. For example, a
            ' payment dated the 10th with DateLastConnected on the 12th stays in, while one
            ' connected on the 8th drops out. GetDate compares dates only.
            Dim f As String = " IsNull(InvoiceHeader)=False And PartnerType = 0 And InvoiceHeader.PaymentOption.PayMode in ('InTransfer','InContinuous') And GetDate(InvoiceHeader.DatePayment) < GetDate(?) and (GetDate(InvoiceHeader.DatePayment) < GetDate(DateLastConnected) OR IsNull(DateLastConnected)=True) and AmountHUF_Account>1000  And InvoiceHeader.IsStorno=False and Customers=?"
            ' "Today" comes from GetSQLTime, so it follows the database server's date.
            Return New XPCollection(Of PCIGroup)(Session, CriteriaOperator.Parse(f, GetSQLTime(Session), Customers))
        End Get
    End Property

    Public ReadOnly Property AssetsHandling() As XPCollection(Of AssetsHandling)
        Get
            Dim f As String = "Customers=?"
            Return New XPCollection(Of AssetsHandling)(Session, CriteriaOperator.Parse(f, Customers))
        End Get
    End Property


End Class
