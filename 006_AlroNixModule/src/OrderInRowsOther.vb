' Defines a persisted XPO order line that belongs to an OrderInHeader through an association and
' holds quantities, list and discount prices in HUF and DEV, VAT, and links to cost, tracking and
' sheet objects. AddRows fills a new row from the header's row_o_ input fields and saves it. Every
' save runs RecalculateRows, which derives net, VAT and gross totals and, when an
' APCSheetByProducts is linked, adds an interest surcharge to the HUF list price. After the save,
' OnSaved has OrderInRows.RecalculateFunding refresh the linked sheet and any sheet the row was
' moved away from. RemoveRows closes the RowIndex gap a removed row leaves behind.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports System.Data.SqlClient
Imports DevExpress.ExpressApp.Xpo
Imports System.Linq

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class OrderInRowsOther
    Inherits BaseObject ' Change this to CustomBaseObject for CodeRush templates.

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the This constructor is called manually from your code.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Totals are recomputed on every save, so the stored Sum* fields always match the prices,
    ''' quantity and VAT in effect at that moment.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        Call RecalculateRows()

    End Sub
    ''' <summary>
    ''' Funding on a sheet depends on this row's saved totals, so it is refreshed only after the
    ''' save. The session is committed after each recalculation so the sheet's new values are
    ''' persisted too.
    ''' </summary>
    Protected Overrides Sub OnSaved()
        MyBase.OnSaved()

        If (Not Me.APCSheetByProducts Is Nothing) Then
            OrderInRows.RecalculateFunding(Me.APCSheetByProducts)

            Me.Session.CommitTransaction()
        End If

        ' A sheet this row was moved away from no longer counts the row's amount.
        If _PreviousAPCSheetByProducts IsNot Nothing AndAlso _PreviousAPCSheetByProducts IsNot Me.APCSheetByProducts Then
            OrderInRows.RecalculateFunding(_PreviousAPCSheetByProducts)
            Me.Session.CommitTransaction()
        End If
        ' Clearing the remembered sheet here lets the next reassignment record a new starting
        ' point.
        _PreviousAPCSheetByProducts = Nothing

    End Sub


#Region "References"
    ''' <summary>
    ''' XPO keeps both sides of this association in step, so assigning the header also puts the row
    ''' in the header's OrderInRowsOther collection.
    ''' </summary>
    <Association("OrderInHeader-OrderInRowsOther", GetType(OrderInHeader))> _
    Public Property OrderInHeader() As OrderInHeader
        Get
            Return _OrderInHeader
        End Get
        Set(ByVal value As OrderInHeader)
            SetPropertyValue("OrderInHeader", _OrderInHeader, value)
        End Set
    End Property
    Private _OrderInHeader As OrderInHeader

    Public Property OfferOutRows() As OfferOutRows
        Get
            Return _OfferOutRows
        End Get
        Set(ByVal value As OfferOutRows)
            SetPropertyValue("OfferOutRows", _OfferOutRows, value)
        End Set
    End Property
    Private _OfferOutRows As OfferOutRows

    ''' <summary>
    ''' Zero-based position of the row inside its header's OrderInRowsOther. AddRows sets it and
    ''' RemoveRows shifts it.
    ''' </summary>
    Public Property RowIndex() As Int64
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property
    Private _RowIndex As Int64 = 0

    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup1", _RowGroup1, value)
        End Set
    End Property
    Private _RowGroup1 As String

    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup2", _RowGroup2, value)
        End Set
    End Property
    Private _RowGroup2 As String

    <RuleRequiredField("OrderInRowsOther-ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Private _ShortName As String

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Private _Description As String

    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceHUF", _ListPriceHUF, value)
        End Set
    End Property
    Private _ListPriceHUF As Double = 0

    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceDEV", _ListPriceDEV, value)
        End Set
    End Property
    Private _ListPriceDEV As Double = 0

    ''' <summary>
    ''' Discount is an absolute amount subtracted from the list price, not a percentage. AddRows
    ''' converts the header's percentage into this amount.
    ''' </summary>
    Public Property DiscountPriceHUF() As Double
        Get
            Return _DiscountPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DiscountPriceHUF", _DiscountPriceHUF, value)
        End Set
    End Property
    Private _DiscountPriceHUF As Double = 0

    Public Property DiscountPriceDEV() As Double
        Get
            Return _DiscountPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DiscountPriceDEV", _DiscountPriceDEV, value)
        End Set
    End Property
    Private _DiscountPriceDEV As Double = 0

    <RuleRequiredField("OrderInRowsOther-QTT", DefaultContexts.Save)> _
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property
    Private _QTT As Double = 0

    ''' <summary>
    ''' The range 1 to 999999999999 is enforced only when validation runs in the named custom
    ''' context, not on an ordinary save.
    ''' </summary>
    <RuleRange("OrderInRowsOther.QTT_Process_RangeRule", "OrderInRows_aGenerateStorageOutFromOrder_Context", 1, 999999999999)> _
    Public Property QTT_Process() As Double
        Get
            Return _QTT_Process
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Process", _QTT_Process, value)
        End Set
    End Property
    Private _QTT_Process As Double = 0

    Public Property QTT_Invoiced() As Double
        Get
            Return _QTT_Invoiced
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Invoiced", _QTT_Invoiced, value)
        End Set
    End Property
    Private _QTT_Invoiced As Double = 0

    <RuleRequiredField("OrderInRowsOther-Units", DefaultContexts.Save)> _
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue("Units", _Units, value)
        End Set
    End Property
    Private _Units As Units

    <RuleRequiredField("OrderInRowsOther-VAT", DefaultContexts.Save)> _
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property
    Private _VAT As VAT

    Public Property QualityOption() As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue("QualityOption", _QualityOption, value)
        End Set
    End Property
    Private _QualityOption As QualityOption

    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property
    Private _UniqueObjects As UniqueObjects

    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property
    Private _CostHolder As CostHolder

    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue("CostPlace", _CostPlace, value)
        End Set
    End Property
    Private _CostPlace As CostPlace

    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property
    Private _JobNumberObjects As JobNumberObjects

    Public Property CustomsTariffs() As CustomsTariffs
        Get
            Return _CustomsTariffs
        End Get
        Set(ByVal value As CustomsTariffs)
            SetPropertyValue("CustomsTariffs", _CustomsTariffs, value)
        End Set
    End Property
    Private _CustomsTariffs As CustomsTariffs

#End Region

    Public Property SumPriceNettoHUF() As Double
        Get
            Return _SumPriceNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceNettoHUF", _SumPriceNettoHUF, value)
        End Set
    End Property
    Private _SumPriceNettoHUF As Double

    Public Property SumPriceNettoDEV() As Double
        Get
            Return _SumPriceNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceNettoDEV", _SumPriceNettoDEV, value)
        End Set
    End Property
    Private _SumPriceNettoDEV As Double

    Public Property SumPriceVATHUF() As Double
        Get
            Return _SumPriceVATHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceVATHUF", _SumPriceVATHUF, value)
        End Set
    End Property
    Private _SumPriceVATHUF As Double

    Public Property SumPriceVATDEV() As Double
        Get
            Return _SumPriceVATDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceVATDEV", _SumPriceVATDEV, value)
        End Set
    End Property
    Private _SumPriceVATDEV As Double

    Public Property SumPriceBruttoHUF() As Double
        Get
            Return _SumPriceBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceBruttoHUF", _SumPriceBruttoHUF, value)
        End Set
    End Property
    Private _SumPriceBruttoHUF As Double

    Public Property SumPriceBruttoDEV() As Double
        Get
            Return _SumPriceBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceBruttoDEV", _SumPriceBruttoDEV, value)
        End Set
    End Property
    Private _SumPriceBruttoDEV As Double

    ' csak APCPlus!
    Public Property ListPriceOriginalHUF() As Double
        Get
            Return _ListPriceOriginalHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceOriginalHUF", _ListPriceOriginalHUF, value)
        End Set
    End Property
    Private _ListPriceOriginalHUF As Double = 0

    ''' <summary>
    ''' Unit price after discount. RecalculateRows multiplies it by QTT to get the net totals.
    ''' </summary>
    Public ReadOnly Property FinalPriceDEV() As Double
        Get
            Return Me.ListPriceDEV - Me.DiscountPriceDEV
        End Get
    End Property
    Public ReadOnly Property FinalPriceHUF() As Double
        Get
            Return Me.ListPriceHUF - Me.DiscountPriceHUF
        End Get
    End Property

  

    Public Property WorkState() As WorkState
        Get
            Return _WorkState
        End Get
        Set(ByVal value As WorkState)
            SetPropertyValue("WorkState", _WorkState, value)
        End Set
    End Property
    Private _WorkState As WorkState

    Public Property WorkStateGroup() As String
        Get
            Return _WorkStateGroup
        End Get
        Set(ByVal value As String)
            SetPropertyValue("WorkStateGroup", _WorkStateGroup, value)
        End Set
    End Property
    Private _WorkStateGroup As String

    Public Property WorkStateExpiration() As DateTime
        Get
            Return _WorkStateExpiration
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("WorkStateExpiration", _WorkStateExpiration, value)
        End Set
    End Property
    Private _WorkStateExpiration As DateTime
    Public Property WorkStateStatus() As DevExpress.Persistent.Base.General.TaskStatus
        Get
            Return _WorkStateStatus
        End Get
        Set(ByVal value As DevExpress.Persistent.Base.General.TaskStatus)
            SetPropertyValue("WorkStateStatus", _WorkStateStatus, value)
        End Set
    End Property
    Private _WorkStateStatus As DevExpress.Persistent.Base.General.TaskStatus

    ' APCTS csak APCPlus!
    Public Property APCSheetByProducts() As APCSheetByProducts
        Get
            Return _APCSheetByProducts
        End Get
        Set(ByVal value As APCSheetByProducts)
            ' The old value is captured before SetPropertyValue overwrites the field.
            Dim oldValue As APCSheetByProducts = _APCSheetByProducts
            ' The sheet is remembered only on a real change made outside loading, and only if none
            ' is remembered yet. After A→B→C before a save, A is kept, so OnSaved can refresh the
            ' sheet the row actually left.
            If SetPropertyValue("APCSheetByProducts", _APCSheetByProducts, value) AndAlso Not IsLoading AndAlso _PreviousAPCSheetByProducts Is Nothing Then
                _PreviousAPCSheetByProducts = oldValue
            End If
        End Set
    End Property
    Private _APCSheetByProducts As APCSheetByProducts
    ''' <summary>
    ''' Sheet the row belonged to before its first unsaved reassignment. OnSaved reads it and then
    ''' clears it.
    ''' </summary>
    Private _PreviousAPCSheetByProducts As APCSheetByProducts

#Region "Procedures"

    ''' <summary>
    ''' Copies the header's pending row input into this row, links the row to the header, and saves
    ''' it. Saving triggers OnSaving, so the totals are filled in at once.
    ''' </summary>
    Public Sub AddRows(ByVal _p_OrderInHeader As OrderInHeader)

        Me.OrderInHeader = _p_OrderInHeader

        Me.CustomsTariffs = _p_OrderInHeader.row_o_CustomsTariffs
        Me.ShortName = _p_OrderInHeader.row_o_ShortName
        Me.QTT = _p_OrderInHeader.row_o_QTT
        Me.Description = _p_OrderInHeader.row_o_Description
        Me.ListPriceDEV = _p_OrderInHeader.row_o_ListPriceDEV
        Me.ListPriceHUF = _p_OrderInHeader.row_o_ListPriceHUF
        Me.Units = _p_OrderInHeader.row_o_Units
        Me.VAT = _p_OrderInHeader.row_o_VAT
        ' The discount percentage becomes an amount rounded to 2 decimals, with halves rounded
        ' away from zero. For example, 10 percent of 1234.565 is 123.4565, which rounds to 123.46.
        Me.DiscountPriceDEV = Math.Round(_p_OrderInHeader.row_o_DiscountPercent / 100 * Me.ListPriceDEV, 2, MidpointRounding.AwayFromZero)
        Me.DiscountPriceHUF = Math.Round(_p_OrderInHeader.row_o_DiscountPercent / 100 * Me.ListPriceHUF, 2, MidpointRounding.AwayFromZero)

        ' APCTS
        Me.APCSheetByProducts = _p_OrderInHeader.row_o_APCSheetByProducts

        ' Assigning OrderInHeader above has already added this row to the collection, so Count
        ' includes it and Count - 1 is its own zero-based index. For example, a third row gets
        ' index 2. The Count = 0 branch still yields 0 if the row is not in the collection.
        If _p_OrderInHeader.OrderInRowsOther.Count = 0 Then
            Me.RowIndex = 0
        Else
            Me.RowIndex = _p_OrderInHeader.OrderInRowsOther.Count - 1
        End If

        ' Saving runs OnSaving and RecalculateRows, then OnSaved and the funding refresh.
        Me.Save()

    End Sub
    ''' <summary>
    ''' Renumbers the header's other rows so that indices stay contiguous once this row is taken
    ''' out. The row itself is neither deleted nor detached here. For example, with indices 0,1,2,3
    ''' and this row at 1, the rows at 2 and 3 become 1 and 2. This row is skipped because its own
    ''' index is not greater than itself.
    ''' </summary>
    Public Sub RemoveRows(ByVal _p_OrderInHeader As OrderInHeader)

        ' Renumbering happens only while the header is editable. Otherwise every index is left
        ' unchanged.
        If _p_OrderInHeader.IsEditable = True Then
            For Each _OIRO In _p_OrderInHeader.OrderInRowsOther
                If _OIRO.RowIndex > Me.RowIndex Then
                    _OIRO.RowIndex -= 1
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Derives the net, VAT and gross totals in both currencies and, if a funding sheet is linked,
    ''' the interest-adjusted HUF list price. A row without a header is left untouched.
    ''' </summary>
    Public Sub RecalculateRows()

        If Me.OrderInHeader Is Nothing Then Exit Sub


        Dim _VAT As Double = 0
        ' VAT.KeyValue is used directly as a multiplier on the net amount. With no VAT object the
        ' VAT totals come out as 0 and gross equals net.
        If Not Me.VAT Is Nothing Then _VAT = Me.VAT.KeyValue

        ' APCTS
        If Not Me.APCSheetByProducts Is Nothing Then
            Dim _InterestValue As Double = 0
            Dim _OutTimeDateDiff As Double = 0
            _InterestValue = Me.APCSheetByProducts.APCSheetHeader.APCParameters.InterestValue
            ' Whole days from the order's execution date to the sheet's funding date. The
            ' surcharge applies only when the funding date comes later and the interest is
            ' positive.
            _OutTimeDateDiff = DateAndTime.DateDiff(DateInterval.Day, Me.OrderInHeader.DateExecution, Me.APCSheetByProducts.FundingDate)
            If _OutTimeDateDiff > 0 And _InterestValue > 0 Then
                If Me.ListPriceOriginalHUF = 0 Then Me.ListPriceOriginalHUF = Me.ListPriceHUF
                ' The interest is prorated on a 360-day year and treated as a percentage, so
                ' days/36000 × rate × base is applied to the HUF price only. For example, 30 days
                ' at 12 on a base of 10000 gives 30/36000 × 12 × 10000 = 100, so the list price
                ' becomes 10100. DEV prices are not adjusted.
                Me.ListPriceHUF = Me.ListPriceOriginalHUF + Math.Round(_OutTimeDateDiff / 36000 * _InterestValue * Me.ListPriceOriginalHUF, 2, MidpointRounding.AwayFromZero)
            End If
        End If

        ' HUF totals are rounded to whole units and DEV totals to 2 decimals, with halves rounded
        ' away from zero. For example, a final price of 1000.4 × 3 = 3001.2 gives a net of 3001
        ' HUF.
        Me.SumPriceNettoHUF = Math.Round(Me.FinalPriceHUF * Me.QTT, 0, MidpointRounding.AwayFromZero)
        Me.SumPriceNettoDEV = Math.Round(Me.FinalPriceDEV * Me.QTT, 2, MidpointRounding.AwayFromZero)

        ' VAT is computed from the already rounded net and rounded again. With 0.27, a net of 3001
        ' gives 810.27, which rounds to 810.
        Me.SumPriceVATHUF = Math.Round(Me.SumPriceNettoHUF * _VAT, 0, MidpointRounding.AwayFromZero)
        Me.SumPriceVATDEV = Math.Round(Me.SumPriceNettoDEV * _VAT, 2, MidpointRounding.AwayFromZero)

        ' Gross is the sum of the two rounded parts, not a separately rounded figure. In the
        ' example, 3001 + 810 = 3811.
        Me.SumPriceBruttoHUF = Me.SumPriceNettoHUF + Me.SumPriceVATHUF
        Me.SumPriceBruttoDEV = Me.SumPriceNettoDEV + Me.SumPriceVATDEV

    End Sub

#End Region

End Class
