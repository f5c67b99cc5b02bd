Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

''' <summary>
''' An import of telecom items and invoices; its rows and the invoices generated from them.
''' </summary>
<DefaultClassOptions(), NavigationItem(False)> _
Public Class SOLLADORImportHeader
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _FileItems As FileData
    Public Property FileItems() As FileData
        Get
            Return _FileItems
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("FileItems", _FileItems, value)
        End Set
    End Property
    Private _FileInvoices As FileData
    Public Property FileInvoices() As FileData
        Get
            Return _FileInvoices
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("FileInvoices", _FileInvoices, value)
        End Set
    End Property
    Private _OutputDirectory As String
    <Size(255)> _
    Public Property OutputDirectory() As String
        Get
            Return _OutputDirectory
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("OutputDirectory", _OutputDirectory, value)
        End Set
    End Property
    <DevExpress.Xpo.Aggregated, Association("SOLLADORImportHeader-SOLLADORImportRows", GetType(SOLLADORImportRows))> _
    Public ReadOnly Property SOLLADORImportRows() As XPCollection(Of SOLLADORImportRows)
        Get
            Return GetCollection(Of SOLLADORImportRows)("SOLLADORImportRows")
        End Get
    End Property
    <DevExpress.Xpo.Aggregated, Association("SOLLADORImportHeader-SOLLADORGeneratedInvoice", GetType(SOLLADORGeneratedInvoice))> _
    Public ReadOnly Property SOLLADORGeneratedInvoice() As XPCollection(Of SOLLADORGeneratedInvoice)
        Get
            Return GetCollection(Of SOLLADORGeneratedInvoice)("SOLLADORGeneratedInvoice")
        End Get
    End Property
End Class
