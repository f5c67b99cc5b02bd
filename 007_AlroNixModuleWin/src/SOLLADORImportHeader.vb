' Acts as the parent record of one import: it holds the CustomersFrom reference, two owned
' FileData uploads and a 255-character output directory. It is also the one side of two
' associations. Both collections are Aggregated, so their rows and generated invoices belong to
' this header and are deleted with it. Setters use SetPropertyValue, so the session tracks changes
' and saves them on commit.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' An import of SOLLADOR telecom data: the item and invoice files of an own company, the imported rows, the invoices generated from them and where their PDFs are exported.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("SQL Imports")>
Public Class SOLLADORImportHeader
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    ''' <summary>
    ''' A plain reference without an Association attribute, so CustomersFrom has no list of import
    ''' headers from this class.
    ''' </summary>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom

    <Aggregated>
    Public Property FileItems() As FileData
        Get
            Return _FileItems
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("FileItems", _FileItems, value)
        End Set
    End Property
    Private _FileItems As FileData

    <Aggregated>
    Public Property FileInvoices() As FileData
        Get
            Return _FileInvoices
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("FileInvoices", _FileInvoices, value)
        End Set
    End Property
    Private _FileInvoices As FileData

    ''' <summary>
    ''' Stored as text only; nothing here checks that the path exists or can be written to.
    ''' </summary>
    <Size(255)>
    Public Property OutputDirectory() As String
        Get
            Return _OutputDirectory
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("OutputDirectory", _OutputDirectory, value)
        End Set
    End Property
    Private _OutputDirectory As String

    ''' <summary>
    ''' GetCollection loads the related rows by association name, so this string must equal the name
    ''' on the SOLLADORImportRows side.
    ''' </summary>
    <Association("SOLLADORImportHeader-SOLLADORImportRows"), Aggregated>
    Public ReadOnly Property SOLLADORImportRows() As XPCollection(Of SOLLADORImportRows)
        Get
            Return GetCollection(Of SOLLADORImportRows)("SOLLADORImportRows")
        End Get
    End Property

    ''' <summary>
    ''' Generated invoices are owned by the header through Aggregated, so deleting the header
    ''' deletes them and, through their own aggregation, their attached documents.
    ''' </summary>
    <Association("SOLLADORImportHeader-SOLLADORGeneratedInvoice"), Aggregated>
    Public ReadOnly Property SOLLADORGeneratedInvoice() As XPCollection(Of SOLLADORGeneratedInvoice)
        Get
            Return GetCollection(Of SOLLADORGeneratedInvoice)("SOLLADORGeneratedInvoice")
        End Get
    End Property
End Class
