' Holds one VAT breakdown line of an invoice header. Each line has its VAT reference, a VAT date,
' net, VAT and gross amounts kept both in HUF and in DEV, and a flag for book-entry readiness.
' Lines hang off InvoiceHeader through a two-sided association. OnSaving fills a missing VAT date
' from the header's DateExecution, so the header link should be set before saving for that default
' to apply.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp
Imports system.Data
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class InvoiceVATRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs on every save, not just the first. If DateVAT is reset to its default later, it is
    ''' refilled from the header on the next save.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' DateVAT = Nothing is true only for the default DateTime value, that is, a date never
        ' assigned, so an explicit date is kept. Without a header the date stays at its default.
        If InvoiceHeader IsNot Nothing And DateVAT = Nothing Then DateVAT = InvoiceHeader.DateExecution
    End Sub

    ''' <summary>
    ''' Many side of the InvoiceHeader-InvoiceVATRows association. Assigning a header puts the line
    ''' into that header's matching collection.
    ''' </summary>
    Private _InvoiceHeader As InvoiceHeader
    <Association("InvoiceHeader-InvoiceVATRows", GetType(InvoiceHeader))> _
    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property

    Private _VAT As VAT
    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property

    Private _DateVAT As DateTime
    Public Property DateVAT As DateTime
        Get
            Return _DateVAT
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateVAT", _DateVAT, value)
        End Set
    End Property

    ''' <summary>
    ''' The amounts are stored independently, and nothing here checks that net plus VAT equals
    ''' gross, for example 100 + 27 = 127. Callers keep the three values consistent in each
    ''' currency.
    ''' </summary>
    Private _AmountNettoHUF As Double
    Public Property AmountNettoHUF As Double
        Get
            Return _AmountNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountNettoHUF", _AmountNettoHUF, value)
        End Set
    End Property

    Private _AmountVATHUF As Double
    Public Property AmountVATHUF As Double
        Get
            Return _AmountVATHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATHUF", _AmountVATHUF, value)
        End Set
    End Property

    Private _AmountBruttoHUF As Double
    Public Property AmountBruttoHUF As Double
        Get
            Return _AmountBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountBruttoHUF", _AmountBruttoHUF, value)
        End Set
    End Property

    Private _AmountNettoDEV As Double
    Public Property AmountNettoDEV As Double
        Get
            Return _AmountNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountNettoDEV", _AmountNettoDEV, value)
        End Set
    End Property

    Private _AmountVATDEV As Double
    Public Property AmountVATDEV As Double
        Get
            Return _AmountVATDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATDEV", _AmountVATDEV, value)
        End Set
    End Property

    Private _AmountBruttoDEV As Double
    Public Property AmountBruttoDEV As Double
        Get
            Return _AmountBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountBruttoDEV", _AmountBruttoDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True for new lines, so a line counts as ready unless code clears the flag.
    ''' </summary>
    Private _ReadyforBookEntryRows As Boolean = True
    Public Property ReadyforBookEntryRows As Boolean
        Get
            Return _ReadyforBookEntryRows
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("ReadyforBookEntryRows", _ReadyforBookEntryRows, value)
        End Set
    End Property


End Class
