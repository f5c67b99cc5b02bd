' Persistent line of a VATReport recording, for one customer and document, the execution date,
' optional links to a registry header, invoice header and GL account, a partner type, output and
' input VAT with their bases, and a VAT2MType classification. It joins its report through the
' VATReport-VATReportGroupCustomers2M association, so setting VATReport adds the line to the
' report's collection. All values are stored as given, and nothing here derives or rounds. There
' is no DeferredDeletion attribute, so the base class's default deletion mode applies.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class VATReportGroupCustomers2M
    Inherits BaseObject

    ''' <summary>
    ''' Backing fields are written only through SetPropertyValue in the setters, so XPO tracks every
    ''' change for the next commit.
    ''' </summary>
    Private _VATReport As VATReport
    Private _Customers As Customers
    Private _DocumentNumber As String
    Private _DateExecution As Date
    Private _RegistryHeader As RegistryHeader
    Private _InvoiceHeader As InvoiceHeader
    Private _GLAccounts As GLAccounts
    Private _PartnerType As ePartnerType
    Private _AmountVATOut As Double
    Private _AmountVATIn As Double
    Private _AmountVATOutBase As Double
    Private _AmountVATInBase As Double
    Private _VAT2MType As eVAT2MType

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Changing VATReport moves the line between report collections, and Nothing detaches it.
    ''' </summary>
    <Association("VATReport-VATReportGroupCustomers2M", GetType(VATReport))> _
    Public Property VATReport() As VATReport
        Get
            Return _VATReport
        End Get
        Set(ByVal value As VATReport)
            SetPropertyValue(Of VATReport)("VATReport", _VATReport, value)
        End Set
    End Property

    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' There is no Size attribute, so the column gets XPO's default string length.
    ''' </summary>
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    ''' <summary>
    ''' RegistryHeader and InvoiceHeader are independent plain references. Nothing here requires
    ''' either one or prevents both being set.
    ''' </summary>
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property

    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue(Of InvoiceHeader)("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' GLAccounts is a plain reference with no back collection on the account side.
    ''' </summary>
    Public Property GLAccounts() As GLAccounts
        Get
            Return _GLAccounts
        End Get
        Set(ByVal value As GLAccounts)
            SetPropertyValue(Of GLAccounts)("GLAccounts", _GLAccounts, value)
        End Set
    End Property

    ''' <summary>
    ''' Enum properties hold 0 until assigned, so PartnerType and VAT2MType start as whichever
    ''' member has value 0.
    ''' </summary>
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property

    ''' <summary>
    ''' The four amounts are stored as unrounded Doubles. Unlike VATReport07 and VATReport08, there
    ''' is no thousands figure.
    ''' </summary>
    Public Property AmountVATOut() As Double
        Get
            Return _AmountVATOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATOut", _AmountVATOut, value)
        End Set
    End Property

    Public Property AmountVATIn() As Double
        Get
            Return _AmountVATIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATIn", _AmountVATIn, value)
        End Set
    End Property

    Public Property AmountVATOutBase() As Double
        Get
            Return _AmountVATOutBase
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATOutBase", _AmountVATOutBase, value)
        End Set
    End Property

    Public Property AmountVATInBase() As Double
        Get
            Return _AmountVATInBase
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATInBase", _AmountVATInBase, value)
        End Set
    End Property

    Public Property VAT2MType() As eVAT2MType
        Get
            Return _VAT2MType
        End Get
        Set(ByVal value As eVAT2MType)
            SetPropertyValue(Of eVAT2MType)("VAT2MType", _VAT2MType, value)
        End Set
    End Property

End Class
