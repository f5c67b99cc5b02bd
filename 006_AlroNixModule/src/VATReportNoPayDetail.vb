' Persistent detail line of a VATReport holding one document's VAT data. It stores the VAT code,
' partner type, VAT and execution dates, document number, customer, pay mode, linked
' RegistryHeader, a note, and a VAT amount with its base. Every setter uses SetPropertyValue, so
' changes are tracked and saved with the session. The class computes nothing, so AmountVATIn and
' AmountVATInBase are stored exactly as the code that fills the line supplies them.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<ImageName("BO_Report")> _
<DeferredDeletion(False)> _
Public Class VATReportNoPayDetail
    Inherits BaseObject
    
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Private _VATReport As VATReport
    ''' <summary>
    ''' Only the VATReport reference takes part in an association here. VAT, Customers and
    ''' RegistryHeader are plain references that XPO does not pair with a collection on the other
    ''' class.
    ''' </summary>
    <Association("VATReport-VATReportNoPayDetail", GetType(VATReport))> _
    Public Property VATReport() As VATReport
        Get
            Return _VATReport
        End Get
        Set(ByVal value As VATReport)
            SetPropertyValue(Of VATReport)("VATReport", _VATReport, value)
        End Set
    End Property
    Private _VAT As VAT
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property
    Private _PartnerType As ePartnerType
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property
    ''' <summary>
    ''' DateVAT and DateExecution are independent, and neither is derived from the other here. A
    ''' date that is never set keeps the default Date value.
    ''' </summary>
    Private _DateVAT As Date
    Public Property DateVAT() As Date
        Get
            Return _DateVAT
        End Get
        Set(ByVal value As Date)
            
            SetPropertyValue("DateVAT", _DateVAT, value)
        End Set
    End Property
    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
           
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Private _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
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
    Private _Note As String
    ''' <summary>
    ''' Size 900 widens the stored column beyond XPO's default string length of 100 characters.
    ''' </summary>
    <Size(900)> _
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property
    Private _PayMode As ePayMode
    Public Property PayMode() As ePayMode
        Get
            Return _PayMode
        End Get
        Set(ByVal value As ePayMode)
            SetPropertyValue(Of ePayMode)("PayMode", _PayMode, value)
        End Set
    End Property
    ''' <summary>
    ''' Because this reference has no association, setting RegistryHeader does not add the line to
    ''' any collection on the registry header.
    ''' </summary>
    Private _RegistryHeader As RegistryHeader
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property

    Private _AmountVATIn As Double
    Public Property AmountVATIn() As Double
        Get
            Return _AmountVATIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountVATIn", _AmountVATIn, value)
        End Set
    End Property
    ''' <summary>
    ''' Both amounts are Doubles, so totals summed over many lines can carry small binary rounding
    ''' differences.
    ''' </summary>
    Private _AmountVATInBase As Double
    Public Property AmountVATInBase() As Double
        Get
            Return _AmountVATInBase
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AmountVATInBase", _AmountVATInBase, value)

        End Set
    End Property
    
End Class
