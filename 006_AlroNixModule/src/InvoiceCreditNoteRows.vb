' Defines one persistent line of a credit note, linked to its InvoiceCreditNoteHeader through the
' shared association. Each row stores a quantity, unit prices, and net, VAT and gross totals, each
' in a HUF and a DEV variant. It also stores optional links to a StorageInRows record and to two
' InvoiceRows records. Every value is stored exactly as assigned, because nothing here computes or
' checks the amounts.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC

''' <summary>
''' Rows are not reachable from navigation or the New menu, so they are created and edited through
''' the header's InvoiceCreditNoteRows collection.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class InvoiceCreditNoteRows
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' No defaults are set, so every Double starts at 0 and every reference starts as Nothing.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Private _InvoiceCreditNoteHeader As InvoiceCreditNoteHeader
    ''' <summary>
    ''' This is the owning side of the header association. Assigning a header adds the row to that
    ''' header's collection, and clearing it removes the row. No required rule exists, so a row can
    ''' be saved without a header.
    ''' </summary>
    <Association("InvoiceCreditNoteHeader-InvoiceCreditNoteRows", GetType(InvoiceCreditNoteHeader))> _
    Public Property InvoiceCreditNoteHeader() As InvoiceCreditNoteHeader
        Get
            Return _InvoiceCreditNoteHeader
        End Get
        Set(ByVal value As InvoiceCreditNoteHeader)
            SetPropertyValue(Of InvoiceCreditNoteHeader)("InvoiceCreditNoteHeader", _InvoiceCreditNoteHeader, value)
        End Set
    End Property

    Private _QTT As Double
    ''' <summary>
    ''' Quantity is a Double with no validation, so zero, negative and fractional values are all
    ''' accepted.
    ''' </summary>
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)

        End Set
    End Property

    Private _PriceHUF As Double
    Public Property PriceHUF() As Double
        Get
            Return _PriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("PriceHUF", _PriceHUF, value)

        End Set
    End Property

    Private _PriceDEV As Double
    Public Property PriceDEV() As Double
        Get
            Return _PriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("PriceDEV", _PriceDEV, value)
        End Set
    End Property

    Private _SumPriceHUF As Double
    ''' <summary>
    ''' The Sum* properties are stored independently. Changing QTT or a price does not update them,
    ''' so code that sets quantity or price must also set the matching HUF and DEV totals.
    ''' </summary>
    Public Property SumPriceHUF() As Double
        Get
            Return _SumPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceHUF", _SumPriceHUF, value)

        End Set
    End Property

    Private _SumPriceDEV As Double
    Public Property SumPriceDEV() As Double
        Get
            Return _SumPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceDEV", _SumPriceDEV, value)

        End Set
    End Property

    Private _SumPriceVATHUF As Double
    Public Property SumPriceVATHUF() As Double
        Get
            Return _SumPriceVATHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceVATHUF", _SumPriceVATHUF, value)

        End Set
    End Property

    Private _SumPriceVATDEV As Double
    Public Property SumPriceVATDEV() As Double
        Get
            Return _SumPriceVATDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceVATDEV", _SumPriceVATDEV, value)

        End Set
    End Property

    Private _SumPriceBruttoHUF As Double
    Public Property SumPriceBruttoHUF() As Double
        Get
            Return _SumPriceBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceBruttoHUF", _SumPriceBruttoHUF, value)

        End Set
    End Property

    Private _SumPriceBruttoDEV As Double
    Public Property SumPriceBruttoDEV() As Double
        Get
            Return _SumPriceBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceBruttoDEV", _SumPriceBruttoDEV, value)

        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Unlimited size maps to an unbounded text column instead of XPO's default limited string
    ''' length.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)

        End Set
    End Property

    Private _StorageInRows As StorageInRows
    ''' <summary>
    ''' This is a plain reference without an Association, so StorageInRows gets no back-collection
    ''' of these rows.
    ''' </summary>
    Public Property StorageInRows() As StorageInRows
        Get
            Return _StorageInRows
        End Get
        Set(ByVal value As StorageInRows)
            SetPropertyValue(Of StorageInRows)("StorageInRows", _StorageInRows, value)

        End Set
    End Property

    Private _FromInvoiceRows As InvoiceRows
    ''' <summary>
    ''' FromInvoiceRows and ToInvoiceRows are two separate one-way references to the same type.
    ''' Either can be Nothing, and they may point to the same row.
    ''' </summary>
    Public Property FromInvoiceRows() As InvoiceRows
        Get
            Return _FromInvoiceRows
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue(Of InvoiceRows)("FromInvoiceRows", _FromInvoiceRows, value)

        End Set
    End Property

    Private _ToInvoiceRows As InvoiceRows
    Public Property ToInvoiceRows() As InvoiceRows
        Get
            Return _ToInvoiceRows
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue(Of InvoiceRows)("ToInvoiceRows", _ToInvoiceRows, value)

        End Set
    End Property

End Class
