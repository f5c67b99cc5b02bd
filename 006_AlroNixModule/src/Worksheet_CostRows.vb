' Persistent cost row owned by a work sheet header through a two-sided association. It holds a
' free-text description, a quantity, grouping texts, a row index and paired _In/_Out price figures
' in DEV and HUF, plus references to controlling, unit, invoice row, storage-out row and work
' sheet row. Every setter goes through SetPropertyValue, so XPO sees each change, marks the row
' dirty in its session and saves it on the next commit. The class computes nothing itself: sums,
' final prices and differences are stored exactly as assigned by whoever sets them.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A cost row of a work sheet (work or material to invoice).
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class Worksheet_CostRows
    Inherits BaseObject

    ''' <summary>
    ''' XPO builds persisted rows through this Session constructor when loading them, so it must
    ''' stay; BaseObject supplies the Guid Oid key.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' XPO pairs the two ends of an association by this string, so the same name must be used on
    ''' the WorkSheet_Header side. XPO also keeps the header's collection in step when this
    ''' reference is set or cleared.
    ''' </summary>
    <Association("WorkSheet_Header-Worksheet_CostRows")>
    Public Property WorkSheet_Header() As WorkSheet_Header
        Get
            Return _WorkSheet_Header
        End Get
        Set(ByVal value As WorkSheet_Header)
            SetPropertyValue(Of WorkSheet_Header)("WorkSheet_Header", _WorkSheet_Header, value)
        End Set
    End Property
    ''' <summary>
    ''' Backing fields sit after their properties here, and in VB their position does not matter.
    ''' What matters is that the name passed to SetPropertyValue matches the property name.
    ''' </summary>
    Private _WorkSheet_Header As WorkSheet_Header


    ''' <summary>
    ''' Plain reference with no Association attribute: XPO stores only the key of the Controlling
    ''' object in this row and keeps no collection of cost rows on the other side.
    ''' </summary>
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
        End Set
    End Property
    Private _Controlling As Controlling


    ''' <summary>
    ''' Unlimited size lets Description hold text longer than the default 100 characters that the
    ''' other string properties here, such as ShortName and the row groups, are limited to.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
    Private _Description As String


    ''' <summary>
    ''' The three Different values are independent stored numbers; nothing here keeps
    ''' DifferentPercent in step with DifferentDEV or DifferentHUF.
    ''' </summary>
    Public Property DifferentDEV() As Double
        Get
            Return _DifferentDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DifferentDEV", _DifferentDEV, value)
        End Set
    End Property
    Private _DifferentDEV As Double


    Public Property DifferentHUF() As Double
        Get
            Return _DifferentHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DifferentHUF", _DifferentHUF, value)
        End Set
    End Property
    Private _DifferentHUF As Double


    Public Property DifferentPercent() As Double
        Get
            Return _DifferentPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DifferentPercent", _DifferentPercent, value)
        End Set
    End Property
    Private _DifferentPercent As Double


    ''' <summary>
    ''' Each price comes as an _In and _Out pair in both DEV and HUF; a change to one of the four is
    ''' not copied to any other.
    ''' </summary>
    Public Property FinalPriceDEV_In() As Double
        Get
            Return _FinalPriceDEV_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FinalPriceDEV_In", _FinalPriceDEV_In, value)
        End Set
    End Property
    Private _FinalPriceDEV_In As Double


    Public Property FinalPriceDEV_Out() As Double
        Get
            Return _FinalPriceDEV_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FinalPriceDEV_Out", _FinalPriceDEV_Out, value)
        End Set
    End Property
    Private _FinalPriceDEV_Out As Double


    Public Property FinalPriceHUF_In() As Double
        Get
            Return _FinalPriceHUF_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FinalPriceHUF_In", _FinalPriceHUF_In, value)
        End Set
    End Property
    Private _FinalPriceHUF_In As Double


    Public Property FinalPriceHUF_Out() As Double
        Get
            Return _FinalPriceHUF_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FinalPriceHUF_Out", _FinalPriceHUF_Out, value)
        End Set
    End Property
    Private _FinalPriceHUF_Out As Double


    ''' <summary>
    ''' Like the storage-out and work sheet row links below, this is a one-way reference: the row
    ''' stores the key, and nothing is tracked from the invoice row's side.
    ''' </summary>
    Public Property InvoiceRows() As InvoiceRows
        Get
            Return _InvoiceRows
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue(Of InvoiceRows)("InvoiceRows", _InvoiceRows, value)
        End Set
    End Property
    Private _InvoiceRows As InvoiceRows


    ''' <summary>
    ''' QTT is a Double, so fractional quantities are kept; this class does not multiply it into any
    ''' price.
    ''' </summary>
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property
    Private _QTT As Double


    ''' <summary>
    ''' RowGroup1 and RowGroup2 are plain texts that the Worksheet_CostRows_ChangeGroup form also
    ''' carries, paired with flags, for the selected cost rows.
    ''' </summary>
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property
    Private _RowGroup1 As String


    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property
    Private _RowGroup2 As String


    ''' <summary>
    ''' RowIndex is only stored; nothing here assigns it or keeps it unique among the header's rows.
    ''' </summary>
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property
    Private _RowIndex As Long


    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _ShortName As String


    Public Property StorageOutRows() As StorageOutRows
        Get
            Return _StorageOutRows
        End Get
        Set(ByVal value As StorageOutRows)
            SetPropertyValue(Of StorageOutRows)("StorageOutRows", _StorageOutRows, value)
        End Set
    End Property
    Private _StorageOutRows As StorageOutRows


    Public Property SumPriceDEV_In() As Double
        Get
            Return _SumPriceDEV_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceDEV_In", _SumPriceDEV_In, value)
        End Set
    End Property
    Private _SumPriceDEV_In As Double


    Public Property SumPriceDEV_Out() As Double
        Get
            Return _SumPriceDEV_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceDEV_Out", _SumPriceDEV_Out, value)
        End Set
    End Property
    Private _SumPriceDEV_Out As Double


    Public Property SumPriceHUF_In() As Double
        Get
            Return _SumPriceHUF_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceHUF_In", _SumPriceHUF_In, value)
        End Set
    End Property
    Private _SumPriceHUF_In As Double


    Public Property SumPriceHUF_Out() As Double
        Get
            Return _SumPriceHUF_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceHUF_Out", _SumPriceHUF_Out, value)
        End Set
    End Property
    Private _SumPriceHUF_Out As Double


    ''' <summary>
    ''' Units is stored as a reference alongside QTT; no conversion between units happens here.
    ''' </summary>
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue(Of Units)("Units", _Units, value)
        End Set
    End Property
    Private _Units As Units


    ''' <summary>
    ''' Links the cost row to a work sheet row without an association. The same work sheet row can
    ''' therefore be referenced by several cost rows, and none of them appears in a list on its
    ''' side.
    ''' </summary>
    Public Property WorkSheet_Rows() As WorkSheet_Rows
        Get
            Return _WorkSheet_Rows
        End Get
        Set(ByVal value As WorkSheet_Rows)
            SetPropertyValue(Of WorkSheet_Rows)("WorkSheet_Rows", _WorkSheet_Rows, value)
        End Set
    End Property
    Private _WorkSheet_Rows As WorkSheet_Rows
End Class
