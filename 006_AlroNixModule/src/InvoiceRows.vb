' Stores one invoice line as an XPO business object and keeps its HUF and DEV net, VAT and gross
' totals in step through CalculateSum. The price, discount and quantity setters call it outside
' load and save, and OnSaving calls it again. On save the row also copies the header's execution
' date and, for a locked non-storno header, rebuilds its InvoiceRowsFIFO records from the linked
' OrderInRows' storage items. Save also fills an empty Controlling from the order parameters.
' AddRows fills a row from the header's row_ staging fields or, for a correction, builds a negated
' copy plus a replacement row. RemoveRows closes the RowIndex gap before deleting, and read-only
' properties derive prices, a main row type and criteria-based collections.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' On save, ChartOfAccounts must have no children, and the rule is evaluated even when
''' ChartOfAccounts is empty rather than skipped. In detail views, the listed items are disabled
''' once the header is not editable; Controlling, ChartOfAccounts and the cost fields are not in
''' that list and stay editable. Both DEV price fields are hidden whenever the header currency's
''' short name is 'HUF'.
''' </summary>
<RuleCriteria("RuleCriteria InvoiceRows-ChartOfAccounts", DefaultContexts.Save, "ChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<Appearance("Disable all properties when InvoiceHeader.IsEditable = False", Enabled:=False, TargetItems:="InvoiceHeader;InvoiceRowtype;RowIndex;CustomsTariffs;ShortName;Description;ListPriceHUF;ListPriceDEV;DiscountPriceHUF;DiscountPriceDEV;QTT;Units;VAT;QualityOption;ContractRows", Criteria:="InvoiceHeader.IsEditable=False", Context:="DetailView")>
<Appearance("Hide DEV when InvoiceHeader.CurrencyName.ShortName = 'HUF'", AppearanceItemType.ViewItem, "InvoiceHeader.CurrencyName.ShortName = 'HUF'", TargetItems:="ListPriceDEV;DiscountPriceDEV", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<DefaultClassOptions()> _
<CreatableItem(False)>
<NavigationItem(False)>
Public Class InvoiceRows
    Inherits BaseObject
    ' Implement your persistent object members here.

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs when a new row is constructed: it takes the header date only if a header is already
    ''' set, and it starts the row as not ready for book entry.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        If Not InvoiceHeader Is Nothing Then
            ' Comparing a DateTime with Nothing tests against DateTime.MinValue, so an unset
            ' header date leaves the row's own date unchanged instead of clearing it.
            If InvoiceHeader.DateExecution = Nothing Then
            Else
                DateExecution = InvoiceHeader.DateExecution
            End If
        End If
        ReadyforBookEntryRows = False
    End Sub
    ''' <summary>
    ''' The steps run in a fixed order: sync the date, recompute sums, rebuild the FIFO records,
    ''' then default Controlling. The Controlling defaults depend on the OrderInRows and
    ''' OrderInRowsOther links already on the row.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Not InvoiceHeader Is Nothing Then
            If InvoiceHeader.DateExecution = Nothing Then
            Else
                DateExecution = InvoiceHeader.DateExecution
            End If
        End If

        ' The setters skip CalculateSum while Session.IsObjectsSaving is true, so this call is
        ' what keeps the stored sums matching prices, quantity and VAT assigned during save
        ' processing.
        CalculateSum()

        If Not OrderInRows Is Nothing Then
            If Not InvoiceHeader Is Nothing Then
                ' The FIFO rebuild only happens once the header is locked and is not a storno, so
                ' rows on an editable header keep whatever FIFO records they already have.
                If InvoiceHeader.IsEditable = False And InvoiceHeader.IsStorno = False Then
                    ' InTransaction evaluation also finds records created but not yet committed in
                    ' this session, so saving twice in one transaction replaces the earlier FIFO
                    ' records instead of adding more.
                    Dim stockroll As XPCollection(Of InvoiceRowsFIFO) = New XPCollection(Of InvoiceRowsFIFO)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("InvoiceRows=?", Me))
                    ' Deleting before re-adding leaves exactly one FIFO record per storage item
                    ' after each save.
                    Session.Delete(stockroll)
                    ' Each storage item of the order row becomes one FIFO record with the same
                    ' StorageInRows and QTT; for example, items with QTT 3 and 2 give two records
                    ' with 3 and 2.
                    For Each writeitem As StorageOutRowsInRows In OrderInRows.StorageOutRowsInRows_Collection
                        Dim xRecord As New InvoiceRowsFIFO(Me.Session)
                        xRecord.InvoiceRows = Me
                        xRecord.StorageInRows = writeitem.StorageInRows
                        xRecord.QTT = writeitem.QTT
                        xRecord.Save()
                    Next
                End If
            End If
            'Controlling feltöltése
            If Me.Controlling Is Nothing Then
                ' Like with leading and trailing wildcards matches "ELŐLEG" anywhere in the
                ' upper-cased short name, which selects the advance default instead of the
                ' ordinary row default.
                If UCase(ShortName) Like "*ELŐLEG*" Then
                    ' A default is applied only when the parameter holds one, so an empty
                    ' parameter leaves Controlling as Nothing and a user-chosen value is never
                    ' overwritten.
                    If Not OrderInRows.OrderInHeader.OrderInParameters.Controlling_InvoiceAdvance_Default Is Nothing Then
                        Me.Controlling = OrderInRows.OrderInHeader.OrderInParameters.Controlling_InvoiceAdvance_Default
                    End If
                Else
                    If Not OrderInRows.OrderInHeader.OrderInParameters.Controlling_Rows_Default Is Nothing Then
                        Me.Controlling = OrderInRows.OrderInHeader.OrderInParameters.Controlling_Rows_Default
                    End If
                End If
            End If
        End If

        ' This runs after the OrderInRows branch and only while Controlling is still empty, so a
        ' row linked to both order types keeps the OrderInRows default.
        If Not OrderInRowsOther Is Nothing Then
            If Me.Controlling Is Nothing Then
                If Not OrderInRowsOther.OrderInHeader.OrderInParameters.Controlling_OtherRows_Default Is Nothing Then
                    Me.Controlling = OrderInRowsOther.OrderInHeader.OrderInParameters.Controlling_OtherRows_Default
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Without _p_InvoiceRows, this row is filled from the header's row_ staging fields as a normal
    ''' row. With it, this row becomes a negated copy of that row, and a second row is created
    ''' through _p_ObjectSpace as its replacement, so both optional arguments must then be passed
    ''' together.
    ''' </summary>
    Public Sub AddRows(ByVal _p_InvoiceHeader As InvoiceHeader, Optional ByVal _p_InvoiceRows As InvoiceRows = Nothing, Optional ByVal _p_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = Nothing)
        If Not _p_InvoiceRows Is Nothing Then
            Dim xInvoiceRows = _p_ObjectSpace.CreateObject(Of InvoiceRows)()
            ' Assigning the header triggers the automatic RowIndex numbering in the InvoiceHeader
            ' setter; the explicit RowIndex assignment further down overrides that value.
            Me.InvoiceHeader = _p_InvoiceHeader
            Me.InvoiceRows = _p_InvoiceRows
            Me.ShortName = _p_InvoiceRows.ShortName
            Me.Description = _p_InvoiceRows.Description
            Me.ListPriceHUF = _p_InvoiceRows.ListPriceHUF
            Me.ListPriceDEV = _p_InvoiceRows.ListPriceDEV
            ' The discount price is a per-unit amount, not a percent: list price 1000 and percent
            ' 10 give 100. InvoiceRows.DiscountPercent always returns 0, so both discount prices
            ' in this branch come out as 0.
            Me.DiscountPriceHUF = Me.ListPriceHUF * (_p_InvoiceRows.DiscountPercent / 100)
            Me.DiscountPriceDEV = Me.ListPriceDEV * (_p_InvoiceRows.DiscountPercent / 100)
            ' Negating the quantity makes every sum of this row the opposite of the original's; an
            ' original QTT of 5 gives -5, so together the two rows net to zero.
            Me.QTT = _p_InvoiceRows.QTT * -1
            Me.Units = _p_InvoiceRows.Units
            Me.VAT = _p_InvoiceRows.VAT
            Me.QualityOption = _p_InvoiceRows.QualityOption
            Me.Controlling = _p_InvoiceRows.Controlling
            Me.UniqueObjects = _p_InvoiceRows.UniqueObjects
            Me.CostHolder = _p_InvoiceRows.CostHolder
            Me.CostPlace = _p_InvoiceRows.CostPlace
            Me.JobNumberObjects = _p_InvoiceRows.JobNumberObjects
            Me.InvoiceRowCorrigendumType = eInvoiceRowCorrigendumType.eOriginalMinus
            Me.InvoicePeriod = _p_InvoiceRows.InvoicePeriod
            Me.CustomsTariffs = _p_InvoiceRows.CustomsTariffs
            Me.ContractRows = _p_InvoiceRows.ContractRows
            Me.OrderInRows = _p_InvoiceRows.OrderInRows
            Me.OrderInRowsOther = _p_InvoiceRows.OrderInRowsOther
            ' Products and Services are taken from the header only when it holds a value, so an
            ' empty staging field keeps this row's current reference.
            If Not _p_InvoiceHeader.row_Products Is Nothing Then
                Me.Products = _p_InvoiceHeader.row_Products
            End If
            If Not _p_InvoiceHeader.row_Services Is Nothing Then
                Me.Services = _p_InvoiceHeader.row_Services
            End If
            ' RowIndex becomes one less than the header's current row count, for example 2 when
            ' the collection holds 3 rows, or 0 when it is empty.
            If _p_InvoiceHeader.InvoiceRows.Count = 0 Then
                Me.RowIndex = 0
            Else
                Me.RowIndex = _p_InvoiceHeader.InvoiceRows.Count - 1
            End If
            Me.Save()

            ' The replacement row takes prices, quantity and VAT from the header's staging fields
            ' and the classification from the original. With original QTT 5 and row_QTT 4, the
            ' three rows sum to 5 - 5 + 4 = 4.
            xInvoiceRows.InvoiceHeader = _p_InvoiceHeader
            xInvoiceRows.InvoiceRows = _p_InvoiceRows
            xInvoiceRows.ShortName = _p_InvoiceRows.ShortName
            xInvoiceRows.Description = _p_InvoiceRows.Description
            xInvoiceRows.ListPriceHUF = _p_InvoiceHeader.row_ListPriceHUF
            xInvoiceRows.ListPriceDEV = _p_InvoiceHeader.row_ListPriceDEV
            xInvoiceRows.DiscountPriceHUF = xInvoiceRows.ListPriceHUF * (_p_InvoiceRows.DiscountPercent / 100)
            xInvoiceRows.DiscountPriceDEV = xInvoiceRows.ListPriceDEV * (_p_InvoiceRows.DiscountPercent / 100)
            xInvoiceRows.QTT = _p_InvoiceHeader.row_QTT
            xInvoiceRows.Units = _p_InvoiceRows.Units
            xInvoiceRows.VAT = _p_InvoiceHeader.row_VAT
            xInvoiceRows.QualityOption = _p_InvoiceRows.QualityOption
            xInvoiceRows.Controlling = _p_InvoiceRows.Controlling
            xInvoiceRows.UniqueObjects = _p_InvoiceRows.UniqueObjects
            xInvoiceRows.CostHolder = _p_InvoiceRows.CostHolder
            xInvoiceRows.CostPlace = _p_InvoiceRows.CostPlace
            xInvoiceRows.JobNumberObjects = _p_InvoiceRows.JobNumberObjects
            xInvoiceRows.InvoiceRowCorrigendumType = eInvoiceRowCorrigendumType.eNew
            xInvoiceRows.InvoicePeriod = _p_InvoiceRows.InvoicePeriod
            xInvoiceRows.CustomsTariffs = _p_InvoiceRows.CustomsTariffs
            xInvoiceRows.ContractRows = _p_InvoiceRows.ContractRows
            xInvoiceRows.OrderInRows = _p_InvoiceRows.OrderInRows
            xInvoiceRows.OrderInRowsOther = _p_InvoiceRows.OrderInRowsOther
            If _p_InvoiceHeader.InvoiceRows.Count = 0 Then
                xInvoiceRows.RowIndex = 0
            Else
                xInvoiceRows.RowIndex = _p_InvoiceHeader.InvoiceRows.Count - 1
            End If
            xInvoiceRows.Save()
        Else
            ' In normal mode _p_InvoiceRows is Nothing, so the self-reference is cleared. Products
            ' and Services are copied even when the header's staging fields are empty.
            Me.InvoiceHeader = _p_InvoiceHeader
            Me.InvoiceRows = _p_InvoiceRows
            Me.ShortName = _p_InvoiceHeader.row_ShortName
            Me.Description = _p_InvoiceHeader.row_Description
            Me.ListPriceHUF = _p_InvoiceHeader.row_ListPriceHUF
            Me.ListPriceDEV = _p_InvoiceHeader.row_ListPriceDEV
            ' Same per-unit discount rule as the correction branch, but with the header's staging
            ' percent: list price 200 and row_DiscountPercent 15 give a discount price of 30.
            Me.DiscountPriceHUF = Me.ListPriceHUF * (_p_InvoiceHeader.row_DiscountPercent / 100)
            Me.DiscountPriceDEV = Me.ListPriceDEV * (_p_InvoiceHeader.row_DiscountPercent / 100)
            Me.QTT = _p_InvoiceHeader.row_QTT
            Me.Units = _p_InvoiceHeader.row_Units
            Me.VAT = _p_InvoiceHeader.row_VAT
            Me.QualityOption = _p_InvoiceHeader.row_QualityOption
            Me.Controlling = _p_InvoiceHeader.row_Controlling
            Me.UniqueObjects = _p_InvoiceHeader.row_UniqueObjects
            Me.CostHolder = _p_InvoiceHeader.row_CostHolder
            Me.CostPlace = _p_InvoiceHeader.row_CostPlace
            Me.JobNumberObjects = _p_InvoiceHeader.row_JobNumberObjects
            Me.InvoiceRowCorrigendumType = eInvoiceRowCorrigendumType.eNormal
            Me.InvoicePeriod = _p_InvoiceHeader.row_InvoicePeriod
            Me.CustomsTariffs = _p_InvoiceHeader.row_CustomsTariffs
            Me.Products = _p_InvoiceHeader.row_Products
            Me.Services = _p_InvoiceHeader.row_Services
            If _p_InvoiceHeader.InvoiceRows.Count = 0 Then
                Me.RowIndex = 0
            Else
                Me.RowIndex = _p_InvoiceHeader.InvoiceRows.Count - 1
            End If
            Me.Save()
        End If
    End Sub

    ''' <summary>
    ''' Every row after this one in the header moves down by one so that the indices stay
    ''' contiguous, for example indices 0,1,2,3 become 0,1,2 after removing index 1. This row itself
    ''' is never shifted, because its index is not greater than itself.
    ''' </summary>
    Public Sub RemoveRows(ByVal _p_InvoiceHeader As InvoiceHeader)
        For Each writeitem As InvoiceRows In _p_InvoiceHeader.InvoiceRows
            If writeitem.RowIndex > Me.RowIndex Then
                writeitem.RowIndex -= 1
            End If
        Next

        Me.Delete()
        Me.Save()
        ' Committing the session transaction writes the deletion and the renumbered rows together,
        ' along with any other pending change in the same session.
        Me.Session.CommitTransaction()
    End Sub

    ''' <summary>
    ''' Mirrors the header's execution date; it is copied on construction and again on every save
    ''' whenever the header has a date.
    ''' </summary>
    Private _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _InvoicePeriod As String
    Public Property InvoicePeriod() As String
        Get
            Return _InvoicePeriod
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("InvoicePeriod", _InvoicePeriod, value)
        End Set
    End Property

    ''' <summary>
    ''' Besides linking the row to its header, the setter numbers new rows. Rows being loaded, saved
    ''' or already marked deleted keep their index.
    ''' </summary>
    Private _InvoiceHeader As InvoiceHeader
    <Association("InvoiceHeader", GetType(InvoiceHeader))>
    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue(Of InvoiceHeader)("InvoiceHeader", _InvoiceHeader, value)
            If Not _InvoiceHeader Is Nothing Then
                If (Session.IsNewObject(Me) And Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Not Session.IsObjectMarkedDeleted(Me)) Then
                    ' This numbering uses the collection count read after the assignment: a count
                    ' of 1 gives RowIndex 1 and a count of 3 gives 3. A count of 0 leaves the
                    ' current index, which starts at 0.
                    Dim xValue As Integer = 1
                    If xValue = _InvoiceHeader.InvoiceRows.Count Then
                        Me.RowIndex = xValue
                    End If
                    If _InvoiceHeader.InvoiceRows.Count > 1 Then
                        Me.RowIndex = _InvoiceHeader.InvoiceRows.Count
                    End If
                End If
            End If
        End Set
    End Property

    Private _InvoiceRowtype As eInvoiceRowType
    Public Property InvoiceRowtype As eInvoiceRowType
        Get
            Return _InvoiceRowtype
        End Get
        Set(value As eInvoiceRowType)
            SetPropertyValue(Of eInvoiceRowType)("InvoiceRowtype", _InvoiceRowtype, value)
        End Set
    End Property

    ''' <summary>
    ''' Position of the row within its header. The InvoiceHeader setter, AddRows and RemoveRows each
    ''' write it.
    ''' </summary>
    Private _RowIndex As Long = 0
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _CustomsTariffs As CustomsTariffs
    Public Property CustomsTariffs() As CustomsTariffs
        Get
            Return _CustomsTariffs
        End Get
        Set(ByVal value As CustomsTariffs)
            SetPropertyValue(Of CustomsTariffs)("CustomsTariffs", _CustomsTariffs, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save. The upper-cased value is also searched for "ELŐLEG" to pick the advance
    ''' Controlling default and the Advance main type.
    ''' </summary>
    Private _ShortName As String
    <Size(255)> _
    <RuleRequiredField("RuleRequiredField for InvoiceRows.ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    <Size(4000)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Outside load and save, each change recalculates the sums, so totals stay current while
    ''' editing; during loading the stored sums are kept as read, and during saving OnSaving
    ''' recalculates them once.
    ''' </summary>
    Private _ListPriceHUF As Double = 0
    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceHUF", _ListPriceHUF, value)
            If Not Session.IsObjectsLoading AndAlso Not Session.IsObjectsSaving Then
                CalculateSum()
            End If
        End Set
    End Property

    Private _ListPriceDEV As Double = 0
    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceDEV", _ListPriceDEV, value)
            If Not Session.IsObjectsLoading AndAlso Not Session.IsObjectsSaving Then
                CalculateSum()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Per-unit discount amount that CalculateSum subtracts from the list price before multiplying
    ''' by QTT.
    ''' </summary>
    Private _DiscountPriceHUF As Double = 0
    Public Property DiscountPriceHUF() As Double
        Get
            Return _DiscountPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DiscountPriceHUF", _DiscountPriceHUF, value)
            If Not Session.IsObjectsLoading AndAlso Not Session.IsObjectsSaving Then
                CalculateSum()
            End If
        End Set
    End Property

    Private _DiscountPriceDEV As Double = 0
    Public Property DiscountPriceDEV() As Double
        Get
            Return _DiscountPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("DiscountPriceDEV", _DiscountPriceDEV, value)
            If Not Session.IsObjectsLoading AndAlso Not Session.IsObjectsSaving Then
                CalculateSum()
            End If
        End Set
    End Property

    ''' <summary>
    ''' May be negative on eOriginalMinus correction rows, which turns every derived sum negative as
    ''' well.
    ''' </summary>
    Private _QTT As Double = 0
    <RuleRequiredField("RuleRequiredField for InvoiceRows.QTT", DefaultContexts.Save)>
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
            If Not Session.IsObjectsLoading AndAlso Not Session.IsObjectsSaving Then
                CalculateSum()
            End If
        End Set
    End Property

    Private _DeliveryNoteOutRows As DeliveryNoteOutRows
    Public Property DeliveryNoteOutRows As DeliveryNoteOutRows
        Get
            Return _DeliveryNoteOutRows
        End Get
        Set(value As DeliveryNoteOutRows)
            SetPropertyValue(Of DeliveryNoteOutRows)("DeliveryNoteOutRows", _DeliveryNoteOutRows, value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden in all views and filled only by AddRows from the header's staging fields; Services
    ''' below follows the same rule.
    ''' </summary>
    Private _Products As Products
    <VisibleInListView(False)>
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    Public Property Products As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property

    Private _Services As Services
    <VisibleInListView(False)>
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    Public Property Services As Services
        Get
            Return _Services
        End Get
        Set(value As Services)
            SetPropertyValue(Of Services)("Services", _Services, value)
        End Set
    End Property

    ''' <summary>
    ''' Written by CalculateSum as QTT times the discounted price, rounded to two decimals; its
    ''' setter does not trigger any recalculation.
    ''' </summary>
    Private _SumPriceHUF As Double
    <VisibleInDetailView(False)>
    Public Property SumPriceHUF() As Double
        Get
            Return _SumPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceHUF", _SumPriceHUF, value)
        End Set
    End Property

    Private _SumPriceDEV As Double
    <VisibleInDetailView(False)>
    Public Property SumPriceDEV() As Double
        Get
            Return _SumPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceDEV", _SumPriceDEV, value)
        End Set
    End Property

    Private _SumPriceVATHUF As Double
    <VisibleInDetailView(False)>
    Public Property SumPriceVATHUF() As Double
        Get
            Return _SumPriceVATHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceVATHUF", _SumPriceVATHUF, value)
        End Set
    End Property

    Private _SumPriceVATDEV As Double
    <VisibleInDetailView(False)>
    Public Property SumPriceVATDEV() As Double
        Get
            Return _SumPriceVATDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceVATDEV", _SumPriceVATDEV, value)
        End Set
    End Property

    Private _SumPriceBruttoHUF As Double
    <VisibleInDetailView(False)>
    Public Property SumPriceBruttoHUF() As Double
        Get
            Return _SumPriceBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceBruttoHUF", _SumPriceBruttoHUF, value)
        End Set
    End Property

    Private _SumPriceBruttoDEV As Double
    <VisibleInDetailView(False)>
    Public Property SumPriceBruttoDEV() As Double
        Get
            Return _SumPriceBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceBruttoDEV", _SumPriceBruttoDEV, value)
        End Set
    End Property

    Private _Weight_NAV As Double
    Public Property Weight_NAV As Double
        Get
            Return _Weight_NAV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("Weight_NAV", _Weight_NAV, value)
        End Set
    End Property

    ''' <summary>
    ''' Subtracted from SumPriceOriginalHUF to give SumGrossMarginOriginalHUF.
    ''' </summary>
    Private _SumAveragePriceHUF As Double
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property SumAveragePriceHUF() As Double
        Get
            Return _SumAveragePriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumAveragePriceHUF", _SumAveragePriceHUF, value)
        End Set
    End Property

    Private _SumAveragePriceDEV As Double
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property SumAveragePriceDEV() As Double
        Get
            Return _SumAveragePriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumAveragePriceDEV", _SumAveragePriceDEV, value)
        End Set
    End Property

    Private _SumGrossMarginHUF As Double
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property SumGrossMarginHUF() As Double
        Get
            Return _SumGrossMarginHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumGrossMarginHUF", _SumGrossMarginHUF, value)
        End Set
    End Property

    Private _SumGrossMarginDEV As Double
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property SumGrossMarginDEV() As Double
        Get
            Return _SumGrossMarginDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumGrossMarginDEV", _SumGrossMarginDEV, value)
        End Set
    End Property

    Private _SumBallanceHUF As Double
    Public Property SumBallanceHUF() As Double
        Get
            Return _SumBallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumBallanceHUF", _SumBallanceHUF, value)
        End Set
    End Property

    Private _SumBallanceDEV As Double
    Public Property SumBallanceDEV() As Double
        Get
            Return _SumBallanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumBallanceDEV", _SumBallanceDEV, value)
        End Set
    End Property

    Private _PricefromPricingHUF As Double
    Public Property PricefromPricingHUF() As Double
        Get
            Return _PricefromPricingHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("PricefromPricingHUF", _PricefromPricingHUF, value)
        End Set
    End Property

    Private _PricefromPricingDEV As Double
    Public Property PricefromPricingDEV() As Double
        Get
            Return _PricefromPricingDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("PricefromPricingDEV", _PricefromPricingDEV, value)
        End Set
    End Property

    Private _LastPriceInDEV As Double
    Public Property LastPriceInDEV As Double
        Get
            Return _LastPriceInDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("LastPriceInDEV", _LastPriceInDEV, value)
        End Set
    End Property

    Private _LastPriceInHUF As Double
    Public Property LastPriceInHUF As Double
        Get
            Return _LastPriceInHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("LastPriceInHUF", _LastPriceInHUF, value)
        End Set
    End Property

    Private _Units As Units
    <RuleRequiredField("RuleRequiredField for InvoiceRows.Units", DefaultContexts.Save)>
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue(Of Units)("Units", _Units, value)
        End Set
    End Property

    Private _VAT As VAT
    <RuleRequiredField("RuleRequiredField for InvoiceRows.VAT", DefaultContexts.Save)>
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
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

    Private _ContractRows As ContractRows
    Public Property ContractRows() As ContractRows
        Get
            Return _ContractRows
        End Get
        Set(ByVal value As ContractRows)
            SetPropertyValue(Of ContractRows)("ContractRows", _ContractRows, value)
        End Set
    End Property

    ''' <summary>
    ''' Lookups offer only Controlling objects with IsParent=False. When it is still empty at save
    ''' time, OnSaving fills it from the order parameters.
    ''' </summary>
    Private _Controlling As Controlling
    <DataSourceCriteria("IsParent=False")>
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
        End Set
    End Property

    ''' <summary>
    ''' Lookups list only accounts whose AccountYear equals the year of the header's execution date.
    ''' The class-level rule further requires the chosen account to have no children.
    ''' </summary>
    Private _ChartOfAccounts As ChartOfAccounts
    <DataSourceCriteria("AccountYear=GetYear('@This.InvoiceHeader.DateExecution')")>
    Public Property ChartOfAccounts() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property

    Private _UniqueObjects As UniqueObjects
    ''' <summary>
    ''' Required only when the header's invoice type has RequireUniqueObjects set in its
    ''' Rule5DMatrix; CostHolder below is governed the same way by RequireCostHolder.
    ''' </summary>
    <RuleRequiredField("InvoiceRows-UniqueObjects", DefaultContexts.Save, TargetCriteria:="InvoiceHeader.InvoiceType.Rule5DMatrix.RequireUniqueObjects=True")>
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    Private _CostHolder As CostHolder
    <RuleRequiredField("InvoiceRows-CostHolder", DefaultContexts.Save, TargetCriteria:="InvoiceHeader.InvoiceType.Rule5DMatrix.RequireCostHolder=True")>
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
        End Set
    End Property

    Private _CostPlace As CostPlace
    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, value)
        End Set
    End Property

    Private _JobNumberObjects As JobNumberObjects
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    Private _Worksheet_CostRows As Worksheet_CostRows
    Public Property Worksheet_CostRows() As Worksheet_CostRows
        Get
            Return _Worksheet_CostRows
        End Get
        Set(ByVal value As Worksheet_CostRows)
            SetPropertyValue(Of Worksheet_CostRows)("Worksheet_CostRows", _Worksheet_CostRows, value)
        End Set
    End Property

    Private _InvoiceRowsAdvance As InvoiceRows
    Public Property InvoiceRowsAdvance() As InvoiceRows
        Get
            Return _InvoiceRowsAdvance
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue(Of InvoiceRows)("InvoiceRowsAdvance", _InvoiceRowsAdvance, value)
        End Set
    End Property

    ''' <summary>
    ''' Set to False when a row is constructed; this class never sets it to True.
    ''' </summary>
    Private _ReadyforBookEntryRows As Boolean
    Public Property ReadyforBookEntryRows() As Boolean
        Get
            Return _ReadyforBookEntryRows
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("ReadyforBookEntryRows", _ReadyforBookEntryRows, value)
        End Set
    End Property

    ''' <summary>
    ''' On both rows of a correction, AddRows sets this to the row being corrected; a normal AddRows
    ''' call clears it.
    ''' </summary>
    Private _InvoiceRows As InvoiceRows
    Public Property InvoiceRows() As InvoiceRows
        Get
            Return _InvoiceRows
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue(Of InvoiceRows)("InvoiceRows", _InvoiceRows, value)
        End Set
    End Property

    ''' <summary>
    ''' Its presence drives the FIFO rebuild and the Controlling default on save, and it makes
    ''' InvoiceRowMainType return TurnOverMaterial. It also lets SumPriceOriginalHUF use the order's
    ''' original price.
    ''' </summary>
    Private _OrderInRows As OrderInRows
    Public Property OrderInRows() As OrderInRows
        Get
            Return _OrderInRows
        End Get
        Set(ByVal value As OrderInRows)
            SetPropertyValue(Of OrderInRows)("OrderInRows", _OrderInRows, value)
        End Set
    End Property

    Private _OrderInRowsOther As OrderInRowsOther
    Public Property OrderInRowsOther() As OrderInRowsOther
        Get
            Return _OrderInRowsOther
        End Get
        Set(ByVal value As OrderInRowsOther)
            SetPropertyValue(Of OrderInRowsOther)("OrderInRowsOther", _OrderInRowsOther, value)
        End Set
    End Property

    Private _WorkflowSystemSteps As WorkflowSystemSteps
    Public Property WorkflowSystemSteps() As WorkflowSystemSteps
        Get
            Return _WorkflowSystemSteps
        End Get
        Set(ByVal value As WorkflowSystemSteps)
            SetPropertyValue(Of WorkflowSystemSteps)("WorkflowSystemSteps", _WorkflowSystemSteps, value)
        End Set
    End Property

    ''' <summary>
    ''' AddRows sets eNormal for rows from staging fields, eOriginalMinus for the negated copy and
    ''' eNew for the replacement row.
    ''' </summary>
    Private _InvoiceRowCorrigendumType As eInvoiceRowCorrigendumType
    Public Property InvoiceRowCorrigendumType() As eInvoiceRowCorrigendumType
        Get
            Return _InvoiceRowCorrigendumType
        End Get
        Set(ByVal value As eInvoiceRowCorrigendumType)
            SetPropertyValue(Of eInvoiceRowCorrigendumType)("InvoiceRowCorrigendumType", _InvoiceRowCorrigendumType, value)
        End Set
    End Property

    ''' <summary>
    ''' Marked NonPersistent, so the value lives only in memory and is lost when the row is
    ''' reloaded.
    ''' </summary>
    Private _QTT_Will As Double
    <NonPersistent()>
    Public Property QTT_Will() As Double
        Get
            Return _QTT_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_Will", _QTT_Will, value)
        End Set
    End Property

    ''' <summary>
    ''' Uses the order row's original list price times QTT when that price is non-zero; this branch
    ''' applies no discount and no rounding. For example, 1200 × 3 = 3600, and without an order row
    ''' or with a zero price the result is SumPriceHUF.
    ''' </summary>
    Public ReadOnly Property SumPriceOriginalHUF As Double
        Get
            If Not OrderInRows Is Nothing Then
                If Not OrderInRows.ListPriceOriginalHUF = 0 Then
                    Return OrderInRows.ListPriceOriginalHUF * QTT
                Else
                    Return SumPriceHUF
                End If
            Else
                Return SumPriceHUF
            End If
        End Get
    End Property

    ''' <summary>
    ''' For example, an original-price sum of 3600 and an average-price sum of 2500 give a margin of
    ''' 1100.
    ''' </summary>
    Public ReadOnly Property SumGrossMarginOriginalHUF As Double
        Get
            Return SumPriceOriginalHUF - SumAveragePriceHUF
        End Get
    End Property

    ''' <summary>
    ''' The checks run in priority order, so a row with an order link is TurnOverMaterial even if
    ''' its short name contains "ELŐLEG". Every case after the advance test returns
    ''' TurnOverServices.
    ''' </summary>
    Public ReadOnly Property InvoiceRowMainType As eInvoiceRowMainType
        Get
            If Not OrderInRows Is Nothing Then
                Return eInvoiceRowMainType.TurnOverMaterial
            ElseIf UCase(ShortName) Like "*ELŐLEG*" Then
                Return eInvoiceRowMainType.Advance
            ElseIf Not OrderInRowsOther Is Nothing Then
                Return eInvoiceRowMainType.TurnOverServices
            ElseIf Not Worksheet_CostRows Is Nothing Then
                Return eInvoiceRowMainType.TurnOverServices
            Else
                Return eInvoiceRowMainType.TurnOverServices
            End If
        End Get
    End Property

    ''' <summary>
    ''' Always 0. AddRows reads it from the row being corrected when it computes that row's discount
    ''' prices.
    ''' </summary>
    Public ReadOnly Property DiscountPercent As Double
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' During load or save it returns Nothing, which becomes 0 for a Double; otherwise it is the
    ''' list price minus the per-unit discount, for example 1000 - 100 = 900.
    ''' </summary>
    Public ReadOnly Property PriceHUF As Double
        Get
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Return ListPriceHUF - DiscountPriceHUF
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property PriceDEV As Double
        Get
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Return ListPriceDEV - DiscountPriceDEV
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a new collection on every access, listing the FIFO records that OnSaving writes for
    ''' this row; the isnull test drops records without a row link.
    ''' </summary>
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property InvoiceRowsFIFO As XPCollection(Of InvoiceRowsFIFO)
        Get
            If Not Me Is Nothing Then
                Return New XPCollection(Of InvoiceRowsFIFO)(Session, CriteriaOperator.Parse("InvoiceRows=? and isnull(InvoiceRows)=False", Me))
            Else
                Return New XPCollection(Of InvoiceRowsFIFO)(Session, CriteriaOperator.Parse("1=2"))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Lists the storage items whose StorageOutRows point at this row's order row. The "1=2"
    ''' criteria gives an empty collection when there is no order row.
    ''' </summary>
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property StorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows)
        Get
            If Not OrderInRows Is Nothing Then
                Return New XPCollection(Of StorageOutRowsInRows)(Session, CriteriaOperator.Parse("StorageOutRows.OrderInRows=?", OrderInRows))
            Else
                Return New XPCollection(Of StorageOutRowsInRows)(Session, CriteriaOperator.Parse("1=2"))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the property name as its accumulator: it starts at 0 and adds the QTT of every
    ''' credit-note row that points back here, for example 2 + 1.5 = 3.5.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property QTT_CreditNote As Double
        Get
            QTT_CreditNote = 0
            Dim xColl As New XPCollection(Of InvoiceCreditNoteRows)(Session, CriteriaOperator.Parse("FromInvoiceRows=?", Me))
            If xColl.Count > 0 Then
                For Each mmi As InvoiceCreditNoteRows In xColl
                    QTT_CreditNote += mmi.QTT
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Recomputes all six sums from QTT, prices and VAT. For example, QTT 4, list 250 and discount
    ''' 25 give a net sum of 900; a VAT KeyValue of 0.27 gives 243, and the gross sum is 1143.
    ''' </summary>
    Public Sub CalculateSum()
        ' Reads the backing field _QTT directly and rounds half away from zero to two decimals, so
        ' 0.125 becomes 0.13 and -0.125 becomes -0.13.
        SumPriceHUF = Math.Round(_QTT * (ListPriceHUF - DiscountPriceHUF), 2, MidpointRounding.AwayFromZero)
        SumPriceDEV = Math.Round(_QTT * (ListPriceDEV - DiscountPriceDEV), 2, MidpointRounding.AwayFromZero)
        ' Without a VAT object both VAT sums are 0, so each gross sum equals its net sum. KeyValue
        ' is multiplied directly, so it acts as a fraction such as 0.27.
        If VAT Is Nothing Then
            SumPriceVATHUF = 0
        Else
            SumPriceVATHUF = Math.Round(SumPriceHUF * VAT.KeyValue, 2, MidpointRounding.AwayFromZero)
        End If
        If VAT Is Nothing Then
            SumPriceVATDEV = 0
        Else
            SumPriceVATDEV = Math.Round(SumPriceDEV * VAT.KeyValue, 2, MidpointRounding.AwayFromZero)
        End If
        ' The gross sums add values that were already rounded, so they need no further rounding.
        SumPriceBruttoHUF = SumPriceHUF + SumPriceVATHUF
        SumPriceBruttoDEV = SumPriceDEV + SumPriceVATDEV
    End Sub

End Class
