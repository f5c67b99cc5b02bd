' Persistent XPO record for a factoring submission to a bank. It links a customer source and a
' customer, stores a send number, a send date and an attached file, and exposes the invoice
' headers that point back to it.
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class InvoiceFactoringBank
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' Bank
    ''' </summary>
    ''' <remarks></remarks>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    Private _Factoring_Send_Number As String
    Public Property Factoring_Send_Number() As String
        Get
            Return _Factoring_Send_Number
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Factoring_Send_Number", _Factoring_Send_Number, value)
        End Set
    End Property

    ''' <summary>
    ''' An unset date holds Date.MinValue, the default for a Date field.
    ''' </summary>
    Private _Factoring_Send_Date As Date
    Public Property Factoring_Send_Date() As Date
        Get
            Return _Factoring_Send_Date
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("Factoring_Send_Date", _Factoring_Send_Date, value)
        End Set
    End Property

    Private _FileData As FileData
    Public Property FileData() As FileData
        Get
            Return _FileData
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("FileData", _FileData, value)
        End Set
    End Property

    ''' <summary>
    ''' This is not an XPO association: each read runs a new query for InvoiceHeader objects whose
    ''' InvoiceFactoringBank equals this record, so two reads return different collection instances.
    ''' To link an invoice, set its InvoiceFactoringBank; adding to this collection does not do
    ''' that.
    ''' </summary>
    Public ReadOnly Property InvoiceHeader() As XPCollection(Of InvoiceHeader)
        Get
            Return New XPCollection(Of InvoiceHeader)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("InvoiceFactoringBank=?", Me))
        End Get
    End Property

End Class
