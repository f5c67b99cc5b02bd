' Describes one persistent row of a GL report. A row holds debit, credit and balance amounts in
' two sets (plain and DEV), accounting dimensions, partner fields, date buckets, and references
' back to the source records. The class only stores these values: no member computes or checks
' them, so the code that creates a row fills each field. A row links to its GLReport through an
' association, and the appearance rules read GLRows and the parent report's InPublic flag.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' Rows are deleted physically and are hidden from navigation and from the New action, so they are
''' created only in code. All view items are drawn in blue when GLRows is null. The ChangeVariant
''' action is hidden whenever the parent GLReport has InPublic set.
''' </summary>
<DeferredDeletion(False)>
<NavigationItem(False)>
<CreatableItem(False)>
<DefaultClassOptions>
<Appearance("Color Blue when not from GLRows", TargetItems:="*", AppearanceItemType:="ViewItem", Criteria:="isnull(GLRows)=True", FontColor:="Blue")>
<Appearance("Hide GLReportRows-ChangeVariant Actions when InPublic", TargetItems:="ChangeVariant", AppearanceItemType:="Action", Criteria:="GLReport.InPublic=True", Visibility:=ViewItemVisibility.Hide)>
<ImageName("BO_Report")> _
Public Class GLReportRows
    Inherits BaseObject

    ''' <summary>
    ''' Session-bound constructor required by XPO. Objects assigned to this row's reference
    ''' properties should come from the same session.
    ''' </summary>
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _GLReport As GLReport
    ''' <summary>
    ''' Many side of 'GLReport-GLReportRows'. Assigning a report files the row under that report's
    ''' collection, and Nothing leaves the row unattached.
    ''' </summary>
    <Association("GLReport-GLReportRows", GetType(GLReport))>
    Public Property GLReport() As GLReport
        Get
            Return _GLReport
        End Get
        Set(ByVal value As GLReport)
            SetPropertyValue(Of GLReport)("GLReport", _GLReport, value)
        End Set
    End Property
    ''' <summary>
    ''' Type and state are stored as plain enum values. Nothing here restricts which combinations
    ''' are allowed or how they relate to the amounts.
    ''' </summary>
    Private _GLReportRowsType As eGLReportRowsType
    Public Property GLReportRowsType() As eGLReportRowsType
        Get
            Return _GLReportRowsType
        End Get
        Set(ByVal value As eGLReportRowsType)
            SetPropertyValue(Of eGLReportRowsType)("GLReportRowsType", _GLReportRowsType, value)
        End Set
    End Property
    Private _GLReportRowsState As eGLReportRowsState
    Public Property GLReportRowsState() As eGLReportRowsState
        Get
            Return _GLReportRowsState
        End Get
        Set(ByVal value As eGLReportRowsState)
            SetPropertyValue(Of eGLReportRowsState)("GLReportRowsState", _GLReportRowsState, value)
        End Set
    End Property
    ''' <summary>
    ''' Link to the ledger row, if there is one. When it is null, the class-level appearance rule
    ''' turns the row blue.
    ''' </summary>
    Private _GLRows As GLRows
    Public Property GLRows() As GLRows
        Get
            Return _GLRows
        End Get
        Set(ByVal value As GLRows)
            SetPropertyValue(Of GLRows)("GLRows", _GLRows, value)
        End Set
    End Property
    ''' <summary>
    ''' The amounts are Double values set independently of each other. BallanceAmount is not derived
    ''' from DebitAmount and CreditAmount here. For example, a caller that wants debit 100 minus
    ''' credit 40 must write 60 itself.
    ''' </summary>
    Private _DebitAmount As Double
    Public Property DebitAmount() As Double
        Get
            Return _DebitAmount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DebitAmount", _DebitAmount, value)
        End Set
    End Property
    Private _CreditAmount As Double
    Public Property CreditAmount() As Double
        Get
            Return _CreditAmount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CreditAmount", _CreditAmount, value)
        End Set
    End Property
    Private _BallanceAmount As Double
    Public Property BallanceAmount() As Double
        Get
            Return _BallanceAmount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceAmount", _BallanceAmount, value)
        End Set
    End Property
    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The lookups for the account and for the controlling item list only entries with IsParent
    ''' False. This filter applies to the UI lookup only, so values assigned in code are not checked
    ''' by it.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")>
    Public Property ChartOfAccounts() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property
    Private _Controlling As Controlling
    <DataSourceCriteria("IsParent=False")>
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
        End Set
    End Property
    ''' <summary>
    ''' Analytical dimensions stored on the row. Each is an independent reference that may be null,
    ''' and none is validated against the chosen account.
    ''' </summary>
    Private _UniqueObjects As UniqueObjects
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property
    Private _CostHolder As CostHolder
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
        End Set
    End Property
    Private _CostPlace As CostPlace
    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, value)
        End Set
    End Property
    Private _JobNumberObjects As JobNumberObjects
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property
    ''' <summary>
    ''' Partner references and ConnectInfo, a free-text field with no format check in this class.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property
    Private _ConnectInfo As String
    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------
    Private _DateExecution_Y As String
    ''' <summary>
    ''' The year, quarter, month and week buckets are stored as strings beside DateExecution, and
    ''' this class never derives them, so the code that fills them must keep them consistent with
    ''' it. As strings they sort by text, so "10" comes before "9" unless the values are written
    ''' with a fixed width.
    ''' </summary>
    Public Property DateExecution_Y() As String
        Get
            Return _DateExecution_Y
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DateExecution_Y", _DateExecution_Y, value)
        End Set
    End Property
    Private _DateExecution_Q As String
    Public Property DateExecution_Q() As String
        Get
            Return _DateExecution_Q
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DateExecution_Q", _DateExecution_Q, value)
        End Set
    End Property
    Private _DateExecution_M As String
    Public Property DateExecution_M() As String
        Get
            Return _DateExecution_M
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DateExecution_M", _DateExecution_M, value)
        End Set
    End Property
    Private _DateExecution_W As String
    Public Property DateExecution_W() As String
        Get
            Return _DateExecution_W
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DateExecution_W", _DateExecution_W, value)
        End Set
    End Property
    ''' <summary>
    ''' Full execution date kept as a Date, so it filters and sorts chronologically, unlike the
    ''' string buckets above.
    ''' </summary>
    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DateExecution", _DateExecution, value)
        End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------
    Private _RegistryHeader As RegistryHeader
    ''' <summary>
    ''' The source records are plain references without associations. The referenced objects have no
    ''' collection back to these rows, and deleting a row leaves them untouched.
    ''' </summary>
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property
    Private _InvoiceHeader As InvoiceHeader
    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue(Of InvoiceHeader)("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property
    Private _InvoiceRows As InvoiceRows
    Public Property InvoiceRows() As InvoiceRows
        Get
            Return _InvoiceRows
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue(Of InvoiceRows)("InvoiceRows", _InvoiceRows, value)
        End Set
    End Property
    Private _RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
    Public Property RegistryRowsFinancialControlling() As RegistryRowsFinancialControlling
        Get
            Return _RegistryRowsFinancialControlling
        End Get
        Set(ByVal value As RegistryRowsFinancialControlling)
            SetPropertyValue(Of RegistryRowsFinancialControlling)("RegistryRowsFinancialControlling", _RegistryRowsFinancialControlling, value)
        End Set
    End Property

    ''' <summary>
    ''' Currency reference stored with the row. No member here converts between the plain and DEV
    ''' amounts.
    ''' </summary>
    Private _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    ''' <summary>
    ''' The explicit 0 matches the Double default, so DEV amounts that are never set read as zero.
    ''' Like the plain balance, BallanceAmountDEV is stored, not computed from the DEV debit and
    ''' credit.
    ''' </summary>
    Private _DebitAmountDEV As Double = 0
    Public Property DebitAmountDEV() As Double
        Get
            Return _DebitAmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DebitAmountDEV", _DebitAmountDEV, value)
        End Set
    End Property
    Private _CreditAmountDEV As Double = 0
    Public Property CreditAmountDEV() As Double
        Get
            Return _CreditAmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CreditAmountDEV", _CreditAmountDEV, value)
        End Set
    End Property
    Private _BallanceAmountDEV As Double = 0
    Public Property BallanceAmountDEV() As Double
        Get
            Return _BallanceAmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceAmountDEV", _BallanceAmountDEV, value)
        End Set
    End Property
End Class
