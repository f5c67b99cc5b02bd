' Converts order prices between HUF and the header's other currency (DEV) and keeps row totals
' consistent for order-in and order-out documents. The OrderInVC part walks every order-in row and
' other row of a header, converts prices in the direction set by the price mode and asks each row
' to recalculate itself. OrderInHeaderFromOfferOutRowsRows is a persistent link from an offer-out
' row to a header, holding the quantity to process. OrderOutRows is a persistent order-out line:
' it copies staged values from its header when added, keeps a 1-based RowIndex in step on removal,
' recomputes its sums from quantity, list price and discount, and can point at an earlier row it
' corrects.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports System.Web

Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

Imports DevExpress.ExpressApp.Actions
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.ExpressApp.Utils

Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Layout

Imports Bravitix.Class.Kernel

Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Metadata

Imports System.Data.SqlClient

Imports AlroNix.Module.BO
Imports DevExpress.ExpressApp.Scheduler
Imports DevExpress.Persistent.Validation.UsedObjects
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Security

Imports AlroNix.Module.General.BaseFunction

Partial Public Class OrderInVC
    Inherits ViewController
#Region "DEV"

    ''' <summary>
    ''' _Object is typed Object, so PriceMode and CurrencyRate are resolved late-bound at run time
    ''' and any object exposing them can be passed.
    ''' </summary>
    Private Sub RecalculateDEV(ByVal _Object As Object, ByVal _OrderInHeader As OrderInHeader)
        Try

            ' Nothing to convert when there is no header or the header's currency is already HUF;
            ' rows are left untouched.
            If _OrderInHeader Is Nothing Then Exit Sub
            If _OrderInHeader.OrderInParameters.CurrencyName.ShortName = "HUF" Then
                Exit Sub
            End If

            For Each R As OrderInRows In _OrderInHeader.OrderInRows
                With R
                    ' eDEVToHUF derives HUF from DEV rounded to whole units, e.g. 12.345 × 390 =
                    ' 4814.55 → 4815; otherwise DEV is derived from HUF to 2 decimals, e.g. 1000 /
                    ' 390 = 2.5641… → 2.56, with midpoints rounded away from zero.
                    If _Object.PriceMode = ePriceMode.eDEVToHUF Then
                        .ListPriceHUF = (Math.Round((.ListPriceDEV * _Object.CurrencyRate), 0, MidpointRounding.AwayFromZero))
                        .DiscountPriceHUF = (Math.Round((.DiscountPriceDEV * _Object.CurrencyRate), 0, MidpointRounding.AwayFromZero))
                    Else
                        ' A zero rate leaves the DEV prices as they are instead of dividing Double
                        ' values by zero, which would yield Infinity or NaN.
                        If _Object.CurrencyRate <> 0 Then
                            .ListPriceDEV = (Math.Round((.ListPriceHUF / _Object.CurrencyRate), 2, MidpointRounding.AwayFromZero))
                            .DiscountPriceDEV = (Math.Round((.DiscountPriceHUF / _Object.CurrencyRate), 2, MidpointRounding.AwayFromZero))
                        End If
                    End If
                    ' Runs after the prices are set so the row's own totals use the converted
                    ' values; it also runs when a zero rate skipped the conversion.
                    .RecalculateRows()
                End With
            Next

            ' Same conversion for the other-rows collection; the rounding here must stay identical
            ' to the loop above or the two lists will disagree.
            For Each R As OrderInRowsOther In _OrderInHeader.OrderInRowsOther
                With R
                    If _Object.PriceMode = ePriceMode.eDEVToHUF Then
                        .ListPriceHUF = (Math.Round((.ListPriceDEV * _Object.CurrencyRate), 0, MidpointRounding.AwayFromZero))
                        .DiscountPriceHUF = (Math.Round((.DiscountPriceDEV * _Object.CurrencyRate), 0, MidpointRounding.AwayFromZero))
                    Else
                        If _Object.CurrencyRate <> 0 Then
                            .ListPriceDEV = (Math.Round((.ListPriceHUF / _Object.CurrencyRate), 2, MidpointRounding.AwayFromZero))
                            .DiscountPriceDEV = (Math.Round((.DiscountPriceHUF / _Object.CurrencyRate), 2, MidpointRounding.AwayFromZero))
                        End If
                    End If
                    .RecalculateRows()
                End With
            Next

        Catch ex As Exception
            ' Any exception ends the loops and is only shown in a critical message box with a
            ' localized caption; rows processed before the failure keep their new prices.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

#End Region

#Region "OrderInRowsRecalculate"
    Private Sub aORI_RecalculateTotalBrutto_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aORI_RecalculateTotalBrutto.Execute
    End Sub
#End Region

#Region "InvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows"
#If REPEATED_IN_ORDERINVC_GENERATEFINALINVOICE Then
    ''' <summary>
    ''' Compiled only when the REPEATED_IN_ORDERINVC_GENERATEFINALINVOICE symbol is defined.
    ''' </summary>
    Private Enum eInvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows
        eDeliveryNoteOutRows = 0
        eOrderInRows = 1
    End Enum
#End If
#End Region

End Class

''' <summary>
''' Hidden from navigation and not creatable from the UI, so instances are expected to be created in
''' code.
''' </summary>
<NavigationItem(False)> _
<CreatableItem(False)> _
<DefaultClassOptions()> _
Public Class OrderInHeaderFromOfferOutRowsRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#Region "Properties"
    Dim _QTT_Process As Double
    ''' <summary>
    ''' Save validation rejects zero or negative quantities; the smallest accepted value is 0.0001.
    ''' </summary>
    <RuleRange("OrderInHeaderFromOfferOutRowsRows-QTT_Process", DefaultContexts.Save, 0.0001, Double.MaxValue)> _
    Public Property QTT_Process() As Double
        Get
            Return _QTT_Process
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Process", _QTT_Process, value)
        End Set
    End Property

    Dim _OfferOutRows As OfferOutRows
    Public Property OfferOutRows() As OfferOutRows
        Get
            Return _OfferOutRows
        End Get
        Set(ByVal value As OfferOutRows)
            SetPropertyValue("OfferOutRows", _OfferOutRows, value)
        End Set
    End Property

    Dim _OrderInHeaderFromOfferOutRowsHeader As OrderInHeaderFromOfferOutRowsHeader
    ''' <summary>
    ''' Two-sided association; the header holds the matching collection of these link rows.
    ''' </summary>
    <Association("OrderInHeaderFromOfferOutRowsHeader-OrderInHeaderFromOfferOutRowsRows", GetType(OrderInHeaderFromOfferOutRowsHeader))> _
    Public Property OrderInHeaderFromOfferOutRowsHeader() As OrderInHeaderFromOfferOutRowsHeader
        Get
            Return _OrderInHeaderFromOfferOutRowsHeader
        End Get
        Set(ByVal value As OrderInHeaderFromOfferOutRowsHeader)
            SetPropertyValue("OrderInHeaderFromOfferOutRowsHeader", _OrderInHeaderFromOfferOutRowsHeader, value)
        End Set
    End Property
#End Region

End Class

''' <summary>
''' DisplayName serves as the default property, so lookups and captions show product number, short
''' name and document number.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DefaultProperty("DisplayName")> _
Public Class OrderOutRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Sums are recomputed on every save, since changing price or discount alone does not update
    ''' them; a row that references an earlier row marks that row as corrected.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        RecalculateSum()
        If Me.OrderOutRows IsNot Nothing Then
            Me.OrderOutRows.IsCorrigendum = True
        End If
    End Sub

#Region "RecalculateSum"
    ''' <summary>
    ''' Gross sum minus a percentage discount, e.g. QTT 3, ListPriceHUF 1000, DiscountPercent 10 →
    ''' 3000 − 300 = 2700; the QTT setter repeats this formula, so change both together.
    ''' </summary>
    Private Sub RecalculateSum()
        Me.SumPriceHUF = Me.QTT * Me.ListPriceHUF
        Me.SumPriceDEV = Me.QTT * Me.ListPriceDEV

        If Me.DiscountPercent <> 0 Then
            Me.SumPriceHUF = Me.SumPriceHUF - ((Me.SumPriceHUF * Me.DiscountPercent) / 100)
            Me.SumPriceDEV = Me.SumPriceDEV - ((Me.SumPriceDEV * Me.DiscountPercent) / 100)
        End If
    End Sub
#End Region

#Region "Sorok hozzáadása az OrderOutHeader objektumokhoz"
    ''' <summary>
    ''' Copies the header's staged row_ values into this row; _p_OrderOutRows is the row being
    ''' corrected, or Nothing for a plain new row.
    ''' </summary>
    Public Sub AddRows(ByVal _p_OrderOutHeader As OrderOutHeader, Optional ByVal _p_OrderOutRows As OrderOutRows = Nothing)
        Me.OrderOutHeader = _p_OrderOutHeader
        Me.OrderOutRows = _p_OrderOutRows

        Me.Products = _p_OrderOutHeader.row_Products

        Me.ListPriceDEV = _p_OrderOutHeader.row_ListPriceDEV
        Me.ListPriceHUF = _p_OrderOutHeader.row_ListPriceHUF
        Me.DiscountPercent = _p_OrderOutHeader.row_DiscountPercent

        Me.QTT = _p_OrderOutHeader.row_QTT

        ' RowIndex is read from the header's row count after OrderOutHeader has been assigned
        ' above, so that order must be kept; an empty collection falls back to 1.
        If _p_OrderOutHeader.OrderOutRows.Count = 0 Then
            Me.RowIndex = 1
        Else
            Me.RowIndex = _p_OrderOutHeader.OrderOutRows.Count
        End If

    End Sub
#End Region

#Region "Sorok sorszámának újraszámozása az OrderOutHeader objektumokból való törlés esetén"
    ''' <summary>
    ''' Works only while this row's own header is editable; otherwise nothing is renumbered or
    ''' deleted.
    ''' </summary>
    Public Sub RemoveRows(ByVal _p_OrderOutHeader As OrderOutHeader)
        If Me.OrderOutHeader.IsEditable = True Then

            ' Closes the gap left by this row, e.g. removing index 2 from 1..4 turns 3 and 4 into
            ' 2 and 3.
            For Each c_OrderOutRows As OrderOutRows In _p_OrderOutHeader.OrderOutRows
                If c_OrderOutRows.RowIndex > Me.RowIndex Then
                    c_OrderOutRows.RowIndex -= 1
                End If
            Next

            ' Delete, Save and CommitTransaction persist the deletion together with every other
            ' pending change in the session, including the renumbered rows.
            MyBase.Delete()
            MyBase.Save()
            MyBase.Session.CommitTransaction()
        End If
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' 1-based position within the header, assigned by AddRows and shifted by RemoveRows.
    ''' </summary>
    Dim _RowIndex As Long
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Dim _OrderOutHeader As OrderOutHeader
    <Association("OrderOutHeader-OrderOutRows", GetType(OrderOutHeader))> _
    Public Property OrderOutHeader() As OrderOutHeader
        Get
            Return _OrderOutHeader
        End Get
        Set(ByVal value As OrderOutHeader)
            SetPropertyValue("OrderOutHeader", _OrderOutHeader, value)
        End Set
    End Property

    Dim _ShipmentOption As ShipmentOption
    Public Property ShipmentOption() As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Dim _QualityOption As QualityOption
    Public Property QualityOption() As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue("QualityOption", _QualityOption, value)
        End Set
    End Property

    Dim _UrgentOption As UrgentOption
    Public Property UrgentOption() As UrgentOption
        Get
            Return _UrgentOption
        End Get
        Set(ByVal value As UrgentOption)
            SetPropertyValue("UrgentOption", _UrgentOption, value)
        End Set
    End Property

    Dim _Products As Products
    <RuleRequiredField("OrderOutRows.Products", DefaultContexts.Save)> _
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    Dim _QTT As Double
    ''' <summary>
    ''' The 0.1 minimum applies only to rows that reference no earlier row, so correction rows may
    ''' carry smaller or zero quantities.
    ''' </summary>
    <RuleRange("OrderOutRows.QTT", DefaultContexts.Save, 0.1, Double.MaxValue, TargetCriteria:="IsNull(OrderOutRows)=True")> _
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)

            ' Skipped while XPO loads or saves objects so stored sums are not overwritten;
            ' otherwise the sums use the new quantity with the current price and discount.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.SumPriceHUF = value * Me.ListPriceHUF
                Me.SumPriceDEV = value * Me.ListPriceDEV

                If Me.DiscountPercent <> 0 Then
                    Me.SumPriceHUF = Me.SumPriceHUF - ((Me.SumPriceHUF * Me.DiscountPercent) / 100)
                    Me.SumPriceDEV = Me.SumPriceDEV - ((Me.SumPriceDEV * Me.DiscountPercent) / 100)
                End If
            End If

        End Set
    End Property

    Dim _QTT_DeliveryNoteIn As Double = 0
    Public Property QTT_DeliveryNoteIn() As Double
        Get
            Return _QTT_DeliveryNoteIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_DeliveryNoteIn", _QTT_DeliveryNoteIn, value)
        End Set
    End Property

    Dim _ListPriceHUF As Double
    ''' <summary>
    ''' The 0.02 minimum is enforced only when the header's currency is HUF.
    ''' </summary>
    <RuleRange("OrderOutRows.ListPriceHUF", DefaultContexts.Save, 0.02, Double.MaxValue, TargetCriteria:="OrderOutHeader.CurrencyName.ShortName='HUF'")> _
    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceHUF", _ListPriceHUF, value)
        End Set
    End Property

    Dim _ListPriceDEV As Double
    ''' <summary>
    ''' The 0.001 minimum is enforced only when the header's currency is not HUF, mirroring the HUF
    ''' rule above.
    ''' </summary>
    <RuleRange("OrderOutRows.ListPriceDEV", DefaultContexts.Save, 0.001, Double.MaxValue, TargetCriteria:="OrderOutHeader.CurrencyName.ShortName!='HUF'")> _
    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceDEV", _ListPriceDEV, value)
        End Set
    End Property

    Dim _SumPriceHUF As Double = 0
    Public Property SumPriceHUF() As Double
        Get
            Return _SumPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceHUF", _SumPriceHUF, value)
        End Set
    End Property

    Dim _SumPriceDEV As Double = 0
    Public Property SumPriceDEV() As Double
        Get
            Return _SumPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceDEV", _SumPriceDEV, value)
        End Set
    End Property

    Dim _DiscountPercent As Double
    Public Property DiscountPercent() As Double
        Get
            Return _DiscountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DiscountPercent", _DiscountPercent, value)
        End Set
    End Property

    Dim _NoteRows As String
    Public Property NoteRows() As String
        Get
            Return _NoteRows
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NoteRows", _NoteRows, value)
        End Set
    End Property

    Dim _NoteRowsPrivate As String
    Public Property NoteRowsPrivate() As String
        Get
            Return _NoteRowsPrivate
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NoteRowsPrivate", _NoteRowsPrivate, value)
        End Set
    End Property

#Region "Helyesbítés naplózása"
    ''' <summary>
    ''' The earlier row this row corrects; OnSaving sets that row's IsCorrigendum and QTT_Original
    ''' reads its quantity.
    ''' </summary>
    Dim _OrderOutRows As OrderOutRows
    Public Property OrderOutRows() As OrderOutRows
        Get
            Return _OrderOutRows
        End Get
        Set(ByVal value As OrderOutRows)
            SetPropertyValue("OrderOutRows", _OrderOutRows, value)
        End Set
    End Property

    Dim _IsCorrigendum As Boolean = False
    Public Property IsCorrigendum() As Boolean
        Get
            Return _IsCorrigendum
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsCorrigendum", _IsCorrigendum, value)
        End Set
    End Property

    ''' <summary>
    ''' Quantity of the referenced earlier row, or 0 when this row corrects nothing.
    ''' </summary>
    Public ReadOnly Property QTT_Original() As Double
        Get
            If Me.OrderOutRows IsNot Nothing Then
                Return Me.OrderOutRows.QTT
            End If
            Return 0
        End Get
    End Property
#End Region

    <VisibleInDetailView(False), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property DisplayName() As String
        Get
            ' Stays empty when no product is set; the document number is appended only when a
            ' header is also present.
            Dim _DisplayName As String = ""

            If Me.Products IsNot Nothing Then
                _DisplayName = Me.Products.ProductNumber.ToString & ", " & Me.Products.ShortName.ToString
                If Me.OrderOutHeader IsNot Nothing Then
                    _DisplayName = _DisplayName & ", " & Me.OrderOutHeader.DocumentNumber
                End If

            End If

            Return _DisplayName
        End Get
    End Property

#End Region

End Class
