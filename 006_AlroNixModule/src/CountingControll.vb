' Defines two persisted XPO business objects for storage records. StorageDate ties a customer
' source and a product to one execution day, and on each save it writes that day's year, month,
' quarter and week into hidden string columns. StorageDateClearingPrice holds quantities before,
' in, out and after, average price values before and after, and optional links to a delivery note,
' an invoice row, a storage-in row or a storage-out row. RowIndex and those links together choose
' the icon the row shows. The two classes share no state and need no call order beyond XPO's own
' save cycle.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

''' <summary>
''' NavigationItem(False) and CreatableItem(False) keep the type out of the navigation bar and the
''' New action. DeferredDeletion(False) makes XPO delete rows physically instead of marking them as
''' deleted.
''' </summary>
<DefaultClassOptions(), NavigationItem(False)>
<CreatableItem(False)> <DeferredDeletion(False)>
Public Class StorageDate
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, not loaded ones. It sets no defaults
    ''' here, so DateExecution stays DateTime.MinValue until something assigns it.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Each part is refilled whenever it differs from DateExecution, so changing DateExecution after
    ''' the first save updates the stored parts. If DateExecution was never set, it is DateTime.MinValue,
    ''' and every part is saved as "1".
    ''' </summary>
    Protected Overrides Sub OnSaving()
        ' The base call runs first, so BaseObject's own saving logic completes before the date
        ' parts are filled.
        MyBase.OnSaving()
        ' Parts are written with ToString and no padding. A month of 11 is stored as "11" and a
        ' month of 3 as "3", so in text order "11" sorts before "3".
        If Me.DateExecutionYear <> Me.DateExecution.Year.ToString Then
            Me.DateExecutionYear = Me.DateExecution.Year.ToString
        End If
        If Me.DateExecutionMonth <> Me.DateExecution.Month.ToString Then
            Me.DateExecutionMonth = Me.DateExecution.Month.ToString
        End If
        ' DatePart with DateInterval.Quarter maps months 1 to 3 to quarter 1, 4 to 6 to quarter 2,
        ' and so on; for example, month 11 gives quarter 4.
        If Me.DateExecutionQuarter <> DatePart(DateInterval.Quarter, Me.DateExecution).ToString Then
            Me.DateExecutionQuarter = DatePart(DateInterval.Quarter, Me.DateExecution).ToString
        End If
        ' DatePart uses its defaults here: Sunday is the first day of the week, and the week
        ' containing 1 January is week 1. Numbers therefore differ from ISO weeks and can go above
        ' 52. When 1 January is a Sunday, that week is week 1 and the next Sunday starts week 2.
        If Me.DateExecutionWeek <> DatePart(DateInterval.WeekOfYear, Me.DateExecution).ToString Then
            Me.DateExecutionWeek = DatePart(DateInterval.WeekOfYear, Me.DateExecution).ToString
        End If
    End Sub
    Dim _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Dim _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property
    ''' <summary>
    ''' Both the getter and the setter drop the time of day, so 15:30 on a given day is stored and
    ''' returned as midnight of that day. Setting another time on the same day compares equal, so
    ''' nothing is marked as changed.
    ''' </summary>
    Dim _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution.Date
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value.Date)
        End Set
    End Property
    ''' <summary>
    ''' Year, month, quarter and week are hidden from the detail, list and lookup views. OnSaving
    ''' refills each part from DateExecution, so a value assigned directly is replaced on the next
    ''' save unless it already matches.
    ''' </summary>
    Dim _DateExecutionYear As String
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public Property DateExecutionYear() As String
        Get
            Return _DateExecutionYear
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DateExecutionYear", _DateExecutionYear, value)
        End Set
    End Property
    Dim _DateExecutionMonth As String
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public Property DateExecutionMonth() As String
        Get
            Return _DateExecutionMonth
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DateExecutionMonth", _DateExecutionMonth, value)
        End Set
    End Property
    Dim _DateExecutionQuarter As String
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public Property DateExecutionQuarter() As String
        Get
            Return _DateExecutionQuarter
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DateExecutionQuarter", _DateExecutionQuarter, value)
        End Set
    End Property
    Dim _DateExecutionWeek As String
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public Property DateExecutionWeek() As String
        Get
            Return _DateExecutionWeek
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DateExecutionWeek", _DateExecutionWeek, value)
        End Set
    End Property
    ''' <summary>
    ''' QTT_Close and the two sums are stored exactly as assigned, with none of the four-decimal
    ''' rounding that StorageDateClearingPrice applies to its quantities.
    ''' </summary>
    Dim _QTT_Close As Double
    Public Property QTT_Close() As Double
        Get
            Return _QTT_Close
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Close", _QTT_Close, value)
        End Set
    End Property
    Dim _SumAveragePriceHUF As Double
    Public Property SumAveragePriceHUF() As Double
        Get
            Return _SumAveragePriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceHUF", _SumAveragePriceHUF, value)
        End Set
    End Property

    Dim _SumPriceHUF As Double
    Public Property SumPriceHUF() As Double
        Get
            Return _SumPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceHUF", _SumPriceHUF, value)
        End Set
    End Property
End Class

''' <summary>
''' Uses the same navigation, creation and deletion options as StorageDate. There is no OnSaving
''' override, so nothing here is derived on save and every value comes from the caller.
''' </summary>
<DefaultClassOptions(), NavigationItem(False)>
<CreatableItem(False)> <DeferredDeletion(False)>
Public Class StorageDateClearingPrice
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Dim _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Dim _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property
    ''' <summary>
    ''' RowIndex drives Image1: 0 and 1 select an icon pair, and any other value shows no icon.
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
    ''' <summary>
    ''' Unlike StorageDate.DateExecution, this keeps the time of day, so two rows on the same day
    ''' keep their distinct times.
    ''' </summary>
    Dim _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    ''' <summary>
    ''' Rounds to four decimals, with halves going away from zero, both when set and when read; for
    ''' example, 1.234567 becomes 1.2346. The setter compares the rounded value, so assigning
    ''' 1.23461 over a stored 1.2346 changes nothing and marks nothing as modified.
    ''' </summary>
    Dim _QTT_Before As Double
    Public Property QTT_Before() As Double
        Get
            Return Math.Round(_QTT_Before, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Before", _QTT_Before, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Dim _QTT_In As Double
    Public Property QTT_In() As Double
        Get
            Return Math.Round(_QTT_In, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_In", _QTT_In, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Dim _QTT_Out As Double
    Public Property QTT_Out() As Double
        Get
            Return Math.Round(_QTT_Out, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Out", _QTT_Out, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    ''' <summary>
    ''' QTT_After is not derived from QTT_Before, QTT_In and QTT_Out in this class; the caller sets
    ''' each of the four separately.
    ''' </summary>
    Dim _QTT_After As Double
    Public Property QTT_After() As Double
        Get
            Return Math.Round(_QTT_After, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_After", _QTT_After, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    ''' <summary>
    ''' The average price values are stored unrounded, unlike the quantity properties above.
    ''' </summary>
    Dim _AveragePriceHUF_After As Double
    Public Property AveragePriceHUF_After() As Double
        Get
            Return _AveragePriceHUF_After
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AveragePriceHUF_After", _AveragePriceHUF_After, value)
        End Set
    End Property
    Dim _SumAveragePriceHUF_After As Double
    Public Property SumAveragePriceHUF_After() As Double
        Get
            Return _SumAveragePriceHUF_After
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceHUF_After", _SumAveragePriceHUF_After, value)
        End Set
    End Property
    Dim _AveragePriceHUF_Before As Double
    Public Property AveragePriceHUF_Before() As Double
        Get
            Return _AveragePriceHUF_Before
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AveragePriceHUF_Before", _AveragePriceHUF_Before, value)
        End Set
    End Property
    Dim _SumAveragePriceHUF_Before As Double
    Public Property SumAveragePriceHUF_Before() As Double
        Get
            Return _SumAveragePriceHUF_Before
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceHUF_Before", _SumAveragePriceHUF_Before, value)
        End Set
    End Property
    Dim _MainIndex As Long
    Public Property MainIndex() As Long
        Get
            Return _MainIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("MainIndex", _MainIndex, value)
        End Set
    End Property

    ''' <summary>
    ''' The four document links are set independently of each other, and Image1 reads them in pairs
    ''' chosen by RowIndex.
    ''' </summary>
    Dim _DeliveryNoteInRRFC As DeliveryNoteInRRFC
    Public Property DeliveryNoteInRRFC() As DeliveryNoteInRRFC
        Get
            Return _DeliveryNoteInRRFC
        End Get
        Set(ByVal value As DeliveryNoteInRRFC)
            SetPropertyValue("DeliveryNoteInRRFC", _DeliveryNoteInRRFC, value)
        End Set
    End Property
    Dim _InvoiceRows As InvoiceRows
    Public Property InvoiceRows() As InvoiceRows
        Get
            Return _InvoiceRows
        End Get
        Set(ByVal value As InvoiceRows)
            SetPropertyValue("InvoiceRows", _InvoiceRows, value)
        End Set
    End Property
    Dim _StorageInRows As StorageInRows
    Public Property StorageInRows() As StorageInRows
        Get
            Return _StorageInRows
        End Get
        Set(ByVal value As StorageInRows)
            SetPropertyValue("StorageInRows", _StorageInRows, value)
        End Set
    End Property
    Dim _StorageOutRowsInRows As StorageOutRowsInRows
    Public Property StorageOutRowsInRows() As StorageOutRowsInRows
        Get
            Return _StorageOutRowsInRows
        End Get
        Set(ByVal value As StorageOutRowsInRows)
            SetPropertyValue("StorageOutRowsInRows", _StorageOutRowsInRows, value)
        End Set
    End Property
    ''' <summary>
    ''' Read-only with no backing field, so XPO does not persist it; it is hidden only from the
    ''' detail view. With RowIndex 0, a DeliveryNoteInRRFC link wins over a StorageInRows link. With
    ''' RowIndex 1, an InvoiceRows link wins over StorageOutRowsInRows, so a row with both of those
    ''' set shows arrow_up_green.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public ReadOnly Property Image1() As System.Drawing.Image
        Get
            Select Case Me.RowIndex
                Case 0
                    If Not Me.DeliveryNoteInRRFC Is Nothing Then
                        Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("arrow_down_blue").Image
                    ElseIf Not Me.StorageInRows Is Nothing Then
                        Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("arrow_down_gear_blue").Image
                    End If
                Case 1
                    If Not Me.InvoiceRows Is Nothing Then
                        Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("arrow_up_green").Image
                    ElseIf Not Me.StorageOutRowsInRows Is Nothing Then
                        Return DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("arrow_up_gear_green").Image
                    End If
            End Select

            ' Reached when RowIndex is neither 0 nor 1, or when neither link of the matching pair
            ' is set, so the cell shows no image.
            Return Nothing
        End Get
    End Property
End Class
