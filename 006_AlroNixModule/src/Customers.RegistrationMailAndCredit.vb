Imports DevExpress.Xpo

''' <summary>
''' The customer data the Windows module reads and imports: the company registration number (printed
''' on the balance sheet), the addresses invoices are mailed to (separated by ";") and the credit line.
''' </summary>
Partial Public Class Customers

    Public Property CompanyRegistrationNumber() As String
        Get
            Return _CompanyRegistrationNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("CompanyRegistrationNumber", _CompanyRegistrationNumber, value)
        End Set
    End Property
    Private _CompanyRegistrationNumber As String

    <Size(255)>
    Public Property EMail_Invoice() As String
        Get
            Return _EMail_Invoice
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("EMail_Invoice", _EMail_Invoice, value)
        End Set
    End Property
    Private _EMail_Invoice As String

    Public Property CreditlineAmountHUF() As Double
        Get
            Return _CreditlineAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CreditlineAmountHUF", _CreditlineAmountHUF, value)
        End Set
    End Property
    Private _CreditlineAmountHUF As Double
End Class
