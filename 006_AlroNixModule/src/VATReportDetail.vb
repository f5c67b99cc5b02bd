' Persistent XPO row holding one line of a VATReport: its VAT, partner type, dates, document
' number, customer, pay mode, registry header, and the output and input amounts with their bases
' and unpaid parts. It links back to its report through the VATReport association, whose other end
' is the Aggregated VATReportDetail collection. Each property is a plain stored value set through
' SetPropertyValue. Nothing here derives one amount from another, so the code that creates the row
' must fill the VAT, base and NoPay columns consistently.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

''' <summary>
''' One detail row of a VATReport. It cannot be created or opened from navigation, so rows are added
''' by code. The parent collection is Aggregated, so the row is deleted together with its report.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), ImageName("BO_Report"), DeferredDeletion(False)>
Public Class VATReportDetail
    Inherits BaseObject

    ''' <summary>
    ''' Tells which kind of line this row is. Code that reads the details can filter or group on it,
    ''' since the amount columns alone do not say so.
    ''' </summary>
    Private _VATReportDetailRowType As eVATReportDetailRowType
    Private _VATReport As VATReport
    Private _VAT As VAT
    Private _PartnerType As ePartnerType
    Private _DateVAT As Date
    Private _DateExecution As Date
    Private _DocumentNumber As String
    Private _Customers As Customers
    Private _Note As String
    Private _PayMode As ePayMode
    ''' <summary>
    ''' Reference to the registry entry the row was taken from. Like Customers and VAT, it is a
    ''' stored link, not a copy of that object's values.
    ''' </summary>
    Private _RegistryHeader As RegistryHeader
    ''' <summary>
    ''' Amounts are Double, so sums over many rows can differ in the last digits. Compare totals
    ''' with a tolerance rather than for exact equality.
    ''' </summary>
    Private _AmountVATOut As Double
    Private _AmountVATIn As Double
    Private _AmountVATOutBase As Double
    Private _AmountVATInBase As Double
    ''' <summary>
    ''' The NoPay amounts start at zero. A row without an unpaid part adds nothing when these
    ''' columns are summed.
    ''' </summary>
    Private _AmountVATInBaseNoPay As Double = 0
    Private _AmountVATInNoPay As Double = 0
    Private _AmountVATOutBaseNoPay As Double = 0
    Private _AmountVATOutNoPay As Double = 0

    ''' <summary>
    ''' Standard XPO constructor. The row must be created in the same session as the VATReport it is
    ''' attached to.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Property VATReportDetailRowType As eVATReportDetailRowType
        Get
            Return _VATReportDetailRowType
        End Get
        Set(ByVal value As eVATReportDetailRowType)
            SetPropertyValue("VATReportDetailRowType", _VATReportDetailRowType, value)
        End Set
    End Property
    ''' <summary>
    ''' The association name must match the one on VATReport.VATReportDetail. If either name is
    ''' changed alone, the two ends are no longer paired.
    ''' </summary>
    <Association("VATReport-VATReportDetail", GetType(VATReport))>
    Public Property VATReport As VATReport
        Get
            Return _VATReport
        End Get
        Set(ByVal value As VATReport)
            ' Setting this reference also places the row in the report's VATReportDetail
            ' collection, because XPO keeps both ends of the association in step.
            SetPropertyValue("VATReport", _VATReport, value)
        End Set
    End Property
    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property
    Public Property PartnerType As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue("PartnerType", _PartnerType, value)
        End Set
    End Property
    ''' <summary>
    ''' Each row keeps its own DateVAT, apart from the report's DateVAT. Nothing here checks that it
    ''' falls inside the report's DateFrom to DateTo range.
    ''' </summary>
    Public Property DateVAT As Date
        Get
            Return _DateVAT
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateVAT", _DateVAT, value)
        End Set
    End Property
    Public Property DateExecution As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    ''' <summary>
    ''' There is no Size attribute, so the default XPO string length of 100 characters applies,
    ''' unlike Note.
    ''' </summary>
    Public Property DocumentNumber As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    ''' <summary>
    ''' Stored with a column length of 900 characters.
    ''' </summary>
    <Size(900)>
    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Note", _Note, value)
        End Set
    End Property
    Public Property PayMode As ePayMode
        Get
            Return _PayMode
        End Get
        Set(ByVal value As ePayMode)
            SetPropertyValue("PayMode", _PayMode, value)
        End Set
    End Property
    Public Property RegistryHeader As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' Out and In amounts sit in separate columns, so one row can carry either or both. The
    ''' report's TotalAmountOut and TotalAmountIn are separate stored values and are not read from
    ''' these.
    ''' </summary>
    Public Property AmountVATOut As Double
        Get
            Return _AmountVATOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATOut", _AmountVATOut, value)
        End Set
    End Property
    Public Property AmountVATIn As Double
        Get
            Return _AmountVATIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATIn", _AmountVATIn, value)
        End Set
    End Property
    ''' <summary>
    ''' A base column holds the amount the VAT is charged on, paired with AmountVATOut. Both are set
    ''' independently, so no rate check ties them together.
    ''' </summary>
    Public Property AmountVATOutBase As Double
        Get
            Return _AmountVATOutBase
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATOutBase", _AmountVATOutBase, value)
        End Set
    End Property
    Public Property AmountVATInBase As Double
        Get
            Return _AmountVATInBase
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATInBase", _AmountVATInBase, value)
        End Set
    End Property
    ''' <summary>
    ''' The NoPay columns mirror the base and VAT pairs for the unpaid part. Nothing here keeps them
    ''' within the full amounts, so the creating code must do that.
    ''' </summary>
    Public Property AmountVATInBaseNoPay As Double
        Get
            Return _AmountVATInBaseNoPay
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATInBaseNoPay", _AmountVATInBaseNoPay, value)
        End Set
    End Property
    Public Property AmountVATInNoPay As Double
        Get
            Return _AmountVATInNoPay
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATInNoPay", _AmountVATInNoPay, value)
        End Set
    End Property
    Public Property AmountVATOutBaseNoPay As Double
        Get
            Return _AmountVATOutBaseNoPay
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATOutBaseNoPay", _AmountVATOutBaseNoPay, value)
        End Set
    End Property
    ''' <summary>
    ''' The last of the four NoPay columns. Its zero default leaves paid rows neutral in any sum
    ''' over the report's details.
    ''' </summary>
    Public Property AmountVATOutNoPay As Double
        Get
            Return _AmountVATOutNoPay
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATOutNoPay", _AmountVATOutNoPay, value)
        End Set
    End Property


End Class
