' Groups, for one CurrencyName, the references an invoice needs: an InvoiceType, a PaymentOption,
' a BankInformation, a Controlling entry and a ReportData. Each is a plain reference without an
' Association, so the referenced objects keep no list of these settings. Every setter goes through
' SetPropertyValue, so the session tracks changes and saves them on commit.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

''' <summary>
''' The invoice settings used for the generated invoices of one currency.
''' </summary>
<DefaultClassOptions(), NavigationItem(False)> _
Public Class SOLLADORTelecomInvoiceType
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Nothing here keeps CurrencyName unique, so two rows can name the same currency.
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
    Private _InvoiceType As InvoiceType
    Public Property InvoiceType() As InvoiceType
        Get
            Return _InvoiceType
        End Get
        Set(ByVal value As InvoiceType)
            SetPropertyValue(Of InvoiceType)("InvoiceType", _InvoiceType, value)
        End Set
    End Property
    Private _PaymentOption As PaymentOption
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
        End Set
    End Property
    Private _BankInformation As BankInformation
    Public Property BankInformation() As BankInformation
        Get
            Return _BankInformation
        End Get
        Set(ByVal value As BankInformation)
            SetPropertyValue(Of BankInformation)("BankInformation", _BankInformation, value)
        End Set
    End Property
    Private _Controlling As Controlling
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
        End Set
    End Property
    ''' <summary>
    ''' Holds a reference to a stored ReportData object rather than a report layout of its own.
    ''' </summary>
    Private _ReportData As ReportData
    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("ReportData", _ReportData, value)
        End Set
    End Property
End Class
