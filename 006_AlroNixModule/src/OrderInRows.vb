' Models one line item of an incoming order as a persistent XPO object, holding quantities, prices
' in HUF and DEV, and derived net, VAT and gross totals. AddRows fills a new row from the header's
' row_* fields and commits it. RecalculateRows turns prices and quantity into the totals, adding
' an interest surcharge to the HUF list price when the row is tied to a funding sheet. OnSaving
' runs that recalculation on every save. OnSaved then rebuilds the used and available amounts of
' the linked sheet, and of any sheet the row was moved away from, which the APCSheetByProducts
' setter records.
Imports System
Imports System.Collections.Generic
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.DC
Imports system.linq
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo.Helpers
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

''' <summary>
''' Hides the change-rows action while the parent header is not editable, keeps users from creating
''' rows directly, and uses DisplayName as the row's caption in lookups.
''' </summary>
<DefaultClassOptions, NavigationItem(False)> _
<Appearance("Hide aOrderIn_ChangeRows when IsEditable=False", AppearanceItemType.Action, "OrderInHeader.IsEditable=False", TargetItems:="aOrderIn_ChangeRows", Visibility:=ViewItemVisibility.Hide)> _
<CreatableItem(False)> _
<DefaultProperty("DisplayName")> _
Public Class OrderInRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Totals are rebuilt on every save, so stored sums always follow the prices and quantity at
    ''' save time.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        Me.RecalculateRows()

        ' RecalculateRows has already run, so the sums are based on QTT before this rounding. Each
        ' quantity is kept to 4 decimals, so 2.00005 becomes 2.0001.
        Me.QTT = Math.Round(Me.QTT, 4, MidpointRounding.AwayFromZero)
        Me.QTT_DeliveryNoted = Math.Round(Me.QTT_DeliveryNoted, 4, MidpointRounding.AwayFromZero)
        Me.QTT_Invoiced = Math.Round(Me.QTT_Invoiced, 4, MidpointRounding.AwayFromZero)
        Me.QTT_Process = Math.Round(Me.QTT_Process, 4, MidpointRounding.AwayFromZero)
        Me.QTT_Storaged = Math.Round(Me.QTT_Storaged, 4, MidpointRounding.AwayFromZero)
        Me.QTT_Storaged_Will = Math.Round(Me.QTT_Storaged_Will, 4, MidpointRounding.AwayFromZero)
    End Sub

    Protected Overrides Sub OnSaved()
        MyBase.OnSaved()

        If Not APCSheetByProducts Is Nothing Then

            RecalculateFunding(APCSheetByProducts)
            ' RecalculateFunding only calls Save on the sheet, so this commit is what persists the
            ' new funding figures.
            Session.CommitTransaction()


        End If

        ' A sheet this row was moved away from no longer counts the row's amount.
        If _PreviousAPCSheetByProducts IsNot Nothing AndAlso _PreviousAPCSheetByProducts IsNot APCSheetByProducts Then
            RecalculateFunding(_PreviousAPCSheetByProducts)
            Session.CommitTransaction()
        End If
        ' Clearing the remembered sheet lets the setter record the next reassignment, measured
        ' from the sheet that is now saved.
        _PreviousAPCSheetByProducts = Nothing


    End Sub

    ''' <summary>
    ''' The used amount is rebuilt from zero, so it cannot drift. Rows of both OrderInRows and
    ''' OrderInRowsOther that point at the same sheet count against one funding. Nothing here
    ''' clamps the result, so it goes negative when usage exceeds the funding. For example,
    ''' 1,000,000 funded and 750,000 used leaves 250,000.
    ''' </summary>
    Friend Shared Sub RecalculateFunding(ByVal _p_APCSheetByProducts As APCSheetByProducts)
        ' The sheet is saved but not committed here, so callers must commit the session
        ' themselves, as OnSaved does.
        _p_APCSheetByProducts.FundingAmountUsedHUF = 0
        Dim xcOrderInRows As XPCollection(Of OrderInRows) = New XPCollection(Of OrderInRows)(_p_APCSheetByProducts.Session, CriteriaOperator.Parse("APCSheetByProducts=?", _p_APCSheetByProducts))
        For Each itmOrderInRows As OrderInRows In xcOrderInRows
            _p_APCSheetByProducts.FundingAmountUsedHUF += itmOrderInRows.SumPriceBruttoHUF
        Next
        Dim xcOrderInRowsOther As XPCollection(Of OrderInRowsOther) = New XPCollection(Of OrderInRowsOther)(_p_APCSheetByProducts.Session, CriteriaOperator.Parse("APCSheetByProducts=?", _p_APCSheetByProducts))
        For Each itmOrderInRowsOther As OrderInRowsOther In xcOrderInRowsOther
            _p_APCSheetByProducts.FundingAmountUsedHUF += itmOrderInRowsOther.SumPriceBruttoHUF
        Next
        ' Available is funding minus used, recomputed from the totals just gathered rather than
        ' adjusted incrementally.
        _p_APCSheetByProducts.FundingAmountAvailableHUF = _p_APCSheetByProducts.FundingAmountHUF - _p_APCSheetByProducts.FundingAmountUsedHUF
        _p_APCSheetByProducts.Save()
    End Sub

    Protected Overrides Sub OnDeleted()
        MyBase.OnDeleted()
    End Sub

    ''' <summary>
    ''' Header, customer, OrderInParameters and CurrencyName must all be set, because they are
    ''' dereferenced below without checks. The method commits the session at the end.
    ''' </summary>
    Public Sub AddRows(ByVal _p_OrderInHeader As OrderInHeader)

        Me.OrderInHeader = _p_OrderInHeader

        Me.Products = _p_OrderInHeader.row_Products.Products
        Me.QTT = _p_OrderInHeader.row_QTT
        Me.QTT_Process = _p_OrderInHeader.row_QTT
        Me.APCSheetByProducts = _p_OrderInHeader.row_APCSheetByProducts

        ''VAT
        Me.VAT = Me.Products.VAT

        ' With n rows already in the header's collection, the index becomes n−1. So 3 rows give
        ' index 2, and both 0 and 1 rows give index 0.
        If _p_OrderInHeader.OrderInRows.Count = 0 Then
            Me.RowIndex = 0
        Else
            Me.RowIndex = _p_OrderInHeader.OrderInRows.Count - 1
        End If

        ''List Price
        If Not Me.OrderInHeader.Customers.Pricing Is Nothing Then
            ' Only the currency of the order is priced. HUF orders fill the HUF list price, and
            ' every other currency fills the DEV list price.
            If _p_OrderInHeader.OrderInParameters.CurrencyName.ShortName = "HUF" Then
                Me.ListPriceHUF = Me.OrderInHeader.Customers.Pricing.GetCurrentPriceNettoHUF(_p_OrderInHeader.row_Products.Products, _p_OrderInHeader.row_QTT, Nothing)
                Me.DiscountPriceHUF = 0
            Else
                Me.ListPriceDEV = Me.OrderInHeader.Customers.Pricing.GetCurrentPriceNettoDEV(_p_OrderInHeader.row_Products.Products, _p_OrderInHeader.row_QTT, Nothing)
                Me.DiscountPriceDEV = 0
            End If
        Else
            If _p_OrderInHeader.OrderInParameters.CurrencyName.ShortName = "HUF" Then
                Me.ListPriceHUF = Me.Products.ListPriceOutHUF
            Else
                Me.ListPriceDEV = Me.Products.ListPriceOutDEV
            End If
        End If


        ''meghagyva a régi értéket
        If _p_OrderInHeader.row_o_ListPriceHUF > 0 Then
            ' A positive list price supplied by the header replaces the looked-up or catalogue
            ' price in that currency. Zero or a negative value keeps the looked-up price.
            Me.ListPriceHUF = _p_OrderInHeader.row_o_ListPriceHUF
        End If
        If _p_OrderInHeader.row_o_ListPriceDEV > 0 Then
            Me.ListPriceDEV = _p_OrderInHeader.row_o_ListPriceDEV
        End If

        ''leadási árak számolása
        If _p_OrderInHeader.row_DiscountPercent > 0 Then
            ' HUF discounts round to whole units and DEV discounts to 2 decimals. For a 12,345
            ' list price at 10%, 1,234.5 rounds away from zero to 1,235.
            Me.DiscountPriceHUF = Math.Round(Me.ListPriceHUF * (_p_OrderInHeader.row_DiscountPercent / 100), 0, MidpointRounding.AwayFromZero)
            Me.DiscountPriceDEV = Math.Round(Me.ListPriceDEV * (_p_OrderInHeader.row_DiscountPercent / 100), 2, MidpointRounding.AwayFromZero)
        End If


        ' The row is persisted right away, before any later save triggers the recalculation of
        ' totals.
        Session.CommitTransaction()

    End Sub

    ''' <summary>
    ''' This only closes the gap in numbering. It neither deletes this row nor commits, and it
    ''' leaves this row's own index unchanged.
    ''' </summary>
    Public Sub RemoveRows(ByVal _p_OrderInHeader As OrderInHeader, ByVal _p_ocur As XPObjectSpace)

        For Each itmOrderInRows As OrderInRows In _p_OrderInHeader.OrderInRows
            ' Removing index 2 from rows 0 to 4 shifts rows 3 and 4 down to 2 and 3.
            If itmOrderInRows.RowIndex > Me.RowIndex Then
                itmOrderInRows.RowIndex -= 1
            End If
        Next

    End Sub

    Private _OrderInHeader As OrderInHeader
    ''' <summary>
    ''' This is the row side of the header's OrderInRows collection, which AddRows and RemoveRows
    ''' count and iterate.
    ''' </summary>
    <Association("OrderInHeader")> _
    Public Property OrderInHeader() As OrderInHeader
        Get
            Return _OrderInHeader
        End Get
        Set(ByVal value As OrderInHeader)
            SetPropertyValue(Of OrderInHeader)("OrderInHeader", _OrderInHeader, value)
        End Set
    End Property



    Private _OfferOutRows As OfferOutRows
    Public Property OfferOutRows() As OfferOutRows
        Get
            Return _OfferOutRows
        End Get
        Set(ByVal value As OfferOutRows)
            SetPropertyValue(Of OfferOutRows)("OfferOutRows", _OfferOutRows, value)
        End Set
    End Property


    Private _RowGroup1 As String
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Private _RowGroup2 As String
    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    ''' <summary>
    ''' This is the row's position in the header, maintained by AddRows and RemoveRows.
    ''' </summary>
    Private _RowIndex As Long
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _Products As Products
    ''' <summary>
    ''' Saving fails validation while no product is chosen.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property



    Private _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property

    Private _QTT_To As Double
    Public Property QTT_To() As Double
        Get
            Return _QTT_To
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_To", _QTT_To, value)
        End Set
    End Property

    Private _QTT_Storaged_Will As Double
    Public Property QTT_Storaged_Will() As Double
        Get
            Return _QTT_Storaged_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_Storaged_Will", _QTT_Storaged_Will, value)
        End Set
    End Property

    Private _QTT_Storaged As Double
    Public Property QTT_Storaged() As Double
        Get
            Return _QTT_Storaged
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_Storaged", _QTT_Storaged, value)
        End Set
    End Property

    Private _QTT_DeliveryNoted As Double
    Public Property QTT_DeliveryNoted() As Double
        Get
            Return _QTT_DeliveryNoted
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_DeliveryNoted", _QTT_DeliveryNoted, value)
        End Set
    End Property

    Private _QTT_Invoiced As Double
    Public Property QTT_Invoiced() As Double
        Get
            Return _QTT_Invoiced
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_Invoiced", _QTT_Invoiced, value)
        End Set
    End Property

    Private _QTT_Process As Double
    ''' <summary>
    ''' The 1 to 999999999999 range is enforced only in the storage-out generation context, not on
    ''' ordinary saves.
    ''' </summary>
    <RuleRange("OrderInRows.QTT_Process_RangeRule", "OrderInRows_aGenerateStorageOutFromOrder_Context", 1, 999999999999)> _
    Public Property QTT_Process() As Double
        Get
            Return _QTT_Process
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_Process", _QTT_Process, value)
        End Set
    End Property

    ''' <summary>
    ''' This holds the HUF list price before the funding-interest surcharge. RecalculateRows fills
    ''' it once when it is zero, and every later surcharge is computed from it, so repeated saves do
    ''' not compound the interest.
    ''' </summary>
    Private _ListPriceOriginalHUF As Double = 0
    Public Property ListPriceOriginalHUF() As Double
        Get
            Return _ListPriceOriginalHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceOriginalHUF", _ListPriceOriginalHUF, value)
        End Set
    End Property


    Private _ListPriceHUF As Double = 0
    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceHUF", _ListPriceHUF, value)
        End Set
    End Property

    Private _ListPriceDEV As Double = 0
    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceDEV", _ListPriceDEV, value)
        End Set
    End Property

    Private _DiscountPriceHUF As Double = 0
    Public Property DiscountPriceHUF() As Double
        Get
            Return _DiscountPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DiscountPriceHUF", _DiscountPriceHUF, value)
        End Set
    End Property

    Private _DiscountPriceDEV As Double = 0
    Public Property DiscountPriceDEV() As Double
        Get
            Return _DiscountPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DiscountPriceDEV", _DiscountPriceDEV, value)
        End Set
    End Property

    Private _FinalPriceHUF As Double
    Private _FinalPriceDEV As Double

    ''' <summary>
    ''' Both final prices are computed on read and are never stored. A 12,345 list price with a
    ''' 1,235 discount gives 11,110.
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

    Private _Description As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Private _DescriptionPrivate As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property DescriptionPrivate() As String
        Get
            Return _DescriptionPrivate
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DescriptionPrivate", _DescriptionPrivate, value)
        End Set
    End Property


    Private _QualityOption As QualityOption
    Public Property QualityOption() As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property

    Private _VAT As VAT
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property

    Private _SumPriceNettoHUF As Double
    Public Property SumPriceNettoHUF() As Double
        Get
            Return _SumPriceNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceNettoHUF", _SumPriceNettoHUF, value)
        End Set
    End Property

    Private _SumPriceNettoDEV As Double
    Public Property SumPriceNettoDEV() As Double
        Get
            Return _SumPriceNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceNettoDEV", _SumPriceNettoDEV, value)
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

    ''' <summary>
    ''' The caption reads product number, short name, then the header document number when there is
    ''' one. It is empty when no product is set.
    ''' </summary>
    <VisibleInDetailView(False), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property DisplayName() As String
        Get
            Dim result As String = ""

            If Not Me.Products Is Nothing Then

                result = Me.Products.ProductNumber.ToString + ", " + Me.Products.ShortName.ToString

                If Not Me.OrderInHeader Is Nothing Then
                    result += ", " + Me.OrderInHeader.DocumentNumber
                End If

            End If

            Return result

        End Get
    End Property


    Public ReadOnly Property DiscountPercent() As Double
        Get

            Dim result As Double = 0

            ' The percentage is derived from the HUF prices, or from the DEV prices when no HUF
            ' list price is set. A zero list price yields 0
            ' rather than dividing by zero. For example, 1,235 / 12,345 * 100 = 10.004, which
            ' shows as 10.
            If Me.ListPriceHUF <> 0 Then
                result = Me.DiscountPriceHUF / Me.ListPriceHUF * 100
            ElseIf Me.ListPriceDEV <> 0 Then
                result = Me.DiscountPriceDEV / Me.ListPriceDEV * 100
            End If

            Return Math.Round(result, 2, MidpointRounding.AwayFromZero)

        End Get
    End Property


    Private _APCSheetByProducts As APCSheetByProducts
    ''' <summary>
    ''' This is the sheet the row pointed to before its first unsaved reassignment. OnSaved uses it
    ''' to recalculate that sheet.
    ''' </summary>
    Private _PreviousAPCSheetByProducts As APCSheetByProducts
    Public Property APCSheetByProducts() As APCSheetByProducts
        Get
            Return _APCSheetByProducts
        End Get
        Set(ByVal value As APCSheetByProducts)
            Dim oldValue As APCSheetByProducts = _APCSheetByProducts
            ' Only the first change since the last save is recorded, and only when not loading
            ' from the database. So moving A→B→C before saving still remembers A, the sheet that
            ' actually counted the row.
            If SetPropertyValue(Of APCSheetByProducts)("APCSheetByProducts", _APCSheetByProducts, value) AndAlso Not IsLoading AndAlso _PreviousAPCSheetByProducts Is Nothing Then
                _PreviousAPCSheetByProducts = oldValue
            End If
        End Set
    End Property


    ''' <summary>
    ''' Each read runs a new query for stock of this product with free quantity left, held in
    ''' storages whose CustomersFrom matches the header's. It needs OrderInHeader to be set.
    ''' </summary>
    <VisibleInListView(False)> _
    Public ReadOnly Property StorageComputed_Collection() As XPCollection(Of StorageComputed)
        Get

            Dim xpqStorageComputed As XPCollection(Of StorageComputed) = New XPCollection(Of StorageComputed)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("Products=? AND QTTFree>0 and Storage.CustomersFrom=?", Me.Products, Me.OrderInHeader.CustomersFrom))

            Return xpqStorageComputed

        End Get
    End Property


    <VisibleInListView(False)> _
    Public ReadOnly Property StorageOutRowsInRows_Collection() As XPCollection(Of StorageOutRowsInRows)
        Get

            ' This finds the storage-out links by this row's Oid through their StorageOutRows.
            Dim xpqStorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("StorageOutRows.OrderInRows.Oid=?", Me.Oid))

            Return xpqStorageOutRowsInRows

        End Get
    End Property

    <VisibleInListView(False), VisibleInDetailView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property DeliveryNoteOutRows() As XPCollection(Of DeliveryNoteOutRows)
        Get

            ' This reaches delivery note rows two links away, through the storage-out links whose
            ' StorageOutRows belong to this row.
            Dim xpcDeliveryNoteOutRows As XPCollection(Of DeliveryNoteOutRows) = New XPCollection(Of DeliveryNoteOutRows)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("StorageOutRowsInRows.StorageOutRows.OrderInRows=?", Me))

            Return xpcDeliveryNoteOutRows

        End Get
    End Property

    ''' <summary>
    ''' HUF and DEV are computed side by side, and only the HUF list price receives the interest
    ''' surcharge.
    ''' </summary>
    Public Sub RecalculateRows()

        ' Without a header nothing is recalculated, and the stored sums keep their previous
        ' values.
        If Me.OrderInHeader Is Nothing Then Exit Sub

        Dim _VAT As Double = 0
        If Not Me.VAT Is Nothing Then
            ' A missing VAT leaves the rate at 0, so VAT sums are 0 and gross equals net.
            _VAT = Me.VAT.KeyValue
        End If

        ''APC
        If Not Me.APCSheetByProducts Is Nothing Then

            Dim _Interest As Double = 0
            Dim _ValueDate As Double = 0

            _Interest = Me.APCSheetByProducts.APCSheetHeader.APCParameters.InterestValue
            ' The day count runs from the order's execution date to the funding date. It is
            ' positive only when funding falls after execution.
            _ValueDate = DateAndTime.DateDiff(DateInterval.Day, Me.OrderInHeader.DateExecution, Me.APCSheetByProducts.FundingDate)

            If _ValueDate > 0 And _Interest > 0 Then

                ' The current list price is captured as the base only the first time, while no
                ' original has been stored.
                If Me.ListPriceOriginalHUF = 0 Then
                    Me.ListPriceOriginalHUF = Me.ListPriceHUF
                End If

                ' For example, 30 days at an interest value of 12 on an original of 10,000 gives
                ' 30/36000×12×10,000 = 100, so the list price becomes 10,100.
                Me.ListPriceHUF = Me.ListPriceOriginalHUF + Math.Round((_ValueDate / 36000) * _Interest * Me.ListPriceOriginalHUF, 2, MidpointRounding.AwayFromZero)

            End If

        End If

        ''Netto
        Me.SumPriceNettoHUF = Math.Round(Me.FinalPriceHUF * Me.QTT, 0, MidpointRounding.AwayFromZero)
        ' As with HUF above, which rounds to whole units, the DEV net is final price times
        ' quantity rounded to 2 decimals. A final price of 11,110 at quantity 3 gives a net of
        ' 33,330.
        Me.SumPriceNettoDEV = Math.Round(Me.FinalPriceDEV * Me.QTT, 2, MidpointRounding.AwayFromZero)

        ''VAT
        Me.SumPriceVATHUF = Math.Round(Me.SumPriceNettoHUF * _VAT, 0, MidpointRounding.AwayFromZero)
        ' KeyValue is applied as a direct multiplier on the rounded net. With a KeyValue of 0.27,
        ' a 33,330 net gives 8,999.1, which rounds to 8,999.
        Me.SumPriceVATDEV = Math.Round(Me.SumPriceNettoDEV * _VAT, 2, MidpointRounding.AwayFromZero)

        ''Brutto
        Me.SumPriceBruttoHUF = Me.SumPriceNettoHUF + Me.SumPriceVATHUF
        ' Gross is the sum of the already rounded net and VAT, so 33,330 + 8,999 = 42,329, with no
        ' further rounding.
        Me.SumPriceBruttoDEV = Me.SumPriceNettoDEV + Me.SumPriceVATDEV

    End Sub

    ''' <summary>
    ''' A True result hides the DEV price columns in list views, so only orders priced in HUF lose
    ''' them.
    ''' </summary>
    <Appearance("Hide DEV properties if HUF", "ViewItem", TargetItems:="ListPriceDEV;DiscountPriceDEV;FinalPriceDEV", Context:="ListView", Visibility:=ViewItemVisibility.Hide)> _
    Public Function RuleHUFMethod() As Boolean

        '' a rácsléptetéshez
        If Me.OrderInHeader Is Nothing Then
            ' Any missing link in header, parameters or currency counts as not HUF, so the DEV
            ' columns stay visible.
            Return False
        End If
        If Me.OrderInHeader.OrderInParameters Is Nothing Then
            Return False
        End If
        If Me.OrderInHeader.OrderInParameters.CurrencyName Is Nothing Then
            Return False
        End If

        ' The match is on the exact short name "HUF".
        If Me.OrderInHeader.OrderInParameters.CurrencyName.ShortName = "HUF" Then
            Return True
        Else
            Return False
        End If

    End Function


End Class
