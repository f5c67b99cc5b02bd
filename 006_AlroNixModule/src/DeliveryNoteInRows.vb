' Represents one persistent row of an incoming delivery note, stored through XPO and tied to its
' DeliveryNoteInHeader by a two-sided association. Rows are usually filled by AddRows, which
' copies the header's row_* staging values and turns the header's discount percent into per-unit
' discount amounts. The read-only totals are recomputed on every read from quantity, list and
' discount prices in HUF and DEV, with VAT added from the linked VAT object. A separate set of
' non-persistent controlled_* fields works out a checking total from QTT_Process, a list price and
' a discount percent. That total is refreshed whenever any of the three inputs changes outside of
' loading or saving.
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering

''' <summary>
''' NavigationItem(False) and CreatableItem(False) keep the type out of the navigation and
''' new-object lists, so rows come into being in code such as AddRows.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False)>
<CreatableItem(False)>
Public Class DeliveryNoteInRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(Session)
    End Sub


    ''' <summary>
    ''' Starts all four quantities at zero for newly created rows only. XPO does not run
    ''' AfterConstruction for rows loaded from the database, so stored quantities are kept.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (http://documentation.devexpress.com/#Xaf/CustomDocument2834).
        Me.QTT = 0
        Me.QTT_Controlled = 0
        Me.QTT_Process = 0
        Me.QTT_Returned = 0
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
    End Sub

    Private _DeliveryNoteInHeader As DeliveryNoteInHeader
    ''' <summary>
    ''' The association name must match the one on the header's collection, or XPO cannot pair the
    ''' two sides.
    ''' </summary>
    <Association("DeliveryNoteInHeader-DeliveryNoteInRows", GetType(DeliveryNoteInHeader))> _
    Public Property DeliveryNoteInHeader() As DeliveryNoteInHeader
        Get
            Return _DeliveryNoteInHeader
        End Get
        Set(value As DeliveryNoteInHeader)
            SetPropertyValue("DeliveryNoteInHeader", _DeliveryNoteInHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' Position of the row within its header, set by AddRows from the header's row count.
    ''' </summary>
    Private _RowIndex As Long = 0
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    Private _Installation As Installation
    Public Property Installation() As Installation
        Get
            Return _Installation
        End Get
        Set(value As Installation)
            SetPropertyValue("Installation", _Installation, value)
        End Set
    End Property

    ''' <summary>
    ''' Net line total in HUF, rounded to whole units with halves going away from zero. For example,
    ''' QTT 3, ListPriceHUF 1000 and DiscountPriceHUF 100 give 3 * 900 = 2700. The discount fields
    ''' hold an amount per unit, not a percent.
    ''' </summary>
    Public ReadOnly Property SumPriceHUF() As Double
        Get
            Return Math.Round(_QTT * (_ListPriceHUF - _DiscountPriceHUF), 0, MidpointRounding.AwayFromZero)
        End Get
    End Property

    ''' <summary>
    ''' Same formula in DEV but kept to two decimals. For example, QTT 3, ListPriceDEV 12.50 and
    ''' DiscountPriceDEV 1.25 give 3 * 11.25 = 33.75.
    ''' </summary>
    Public ReadOnly Property SumPriceDEV() As Double
        Get
            Return Math.Round(_QTT * (_ListPriceDEV - _DiscountPriceDEV), 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public ReadOnly Property SumPriceVATHUF() As Double
        Get
            ' Without a VAT object the tax is zero instead of failing, so the brutto total equals
            ' the net total for such rows.
            If Me.VAT Is Nothing Then Return 0

            ' Tax is the already rounded net total times VAT.KeyValue, rounded again to whole HUF.
            ' A KeyValue of 0.27 on a net of 2700 gives 729.
            Return Math.Round(SumPriceHUF * Me.VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public ReadOnly Property SumPriceVATDEV() As Double
        Get
            If Me.VAT Is Nothing Then Return 0
            Return Math.Round(SumPriceDEV * Me.VAT.KeyValue, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    ''' <summary>
    ''' Adds the separately rounded net and tax, so the gross can differ by a unit from rounding the
    ''' unrounded product once.
    ''' </summary>
    Public ReadOnly Property SumPriceBruttoHUF() As Double
        Get
            Return SumPriceHUF + SumPriceVATHUF
        End Get
    End Property

    Public ReadOnly Property SumPriceBruttoDEV() As Double
        Get
            Return SumPriceDEV + SumPriceVATDEV
        End Get
    End Property

    Private _ListPriceHUF As Double = 0
    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("ListPriceHUF", _ListPriceHUF, value)
        End Set
    End Property

    Private _ListPriceDEV As Double = 0
    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("ListPriceDEV", _ListPriceDEV, value)
        End Set
    End Property

    Private _DiscountPriceHUF As Double = 0
    Public Property DiscountPriceHUF() As Double
        Get
            Return _DiscountPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("DiscountPriceHUF", _DiscountPriceHUF, value)
        End Set
    End Property

    Private _DiscountPriceDEV As Double = 0
    Public Property DiscountPriceDEV() As Double
        Get
            Return _DiscountPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("DiscountPriceDEV", _DiscountPriceDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' Checked by the validation module when saving. The value is zeroed in AfterConstruction and
    ''' copied from the header in AddRows.
    ''' </summary>
    Private _QTT As Double = 0
    <RuleRequiredField("RuleRequiredField for DeliveryNoteInRows.QTT", DefaultContexts.Save)>
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property

    ''' <summary>
    ''' Besides being stored, a change here also feeds controlled_SumPrice together with
    ''' controlled_ListPrice and controlled_DiscountPercent.
    ''' </summary>
    Private _QTT_Process As Double

    Public Property QTT_Process() As Double
        Get
            Return _QTT_Process
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Process", _QTT_Process, value)
            ' The guard skips recalculation while XPO fills or saves objects, so loading a row
            ' does not write a controlled total computed from fields not yet set.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.controlled_SumPrice = SetRowSumPrice(value, Me.controlled_ListPrice, Me.controlled_DiscountPercent)
            End If
        End Set
    End Property


    Private _QTT_Controlled As Double
    Public Property QTT_Controlled() As Double
        Get
            Return _QTT_Controlled
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Controlled", _QTT_Controlled, value)
        End Set
    End Property


    Private _QTT_Returned As Double
    Public Property QTT_Returned() As Double
        Get
            Return _QTT_Returned
        End Get
        Set(value As Double)
            SetPropertyValue("QTT_Returned", _QTT_Returned, value)
        End Set
    End Property

    Private _Units As Units
    <RuleRequiredField("RuleRequiredField for DeliveryNoteInRows.Units", DefaultContexts.Save)>
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(value As Units)
            SetPropertyValue("Units", _Units, value)
        End Set
    End Property

    Private _VAT As VAT
    <RuleRequiredField("RuleRequiredField for DeliveryNoteInRows.VAT", DefaultContexts.Save)>
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property

    Private _OrderOutRows As OrderOutRows
    Public Property OrderOutRows() As OrderOutRows
        Get
            Return _OrderOutRows
        End Get
        Set(value As OrderOutRows)
            SetPropertyValue("OrderOutRows", _OrderOutRows, value)
        End Set
    End Property

    Private _OfferInRows As OfferInRows
    Public Property OfferInRows() As OfferInRows
        Get
            Return _OfferInRows
        End Get
        Set(value As OfferInRows)
            SetPropertyValue("OfferInRows", _OfferInRows, value)
        End Set
    End Property

    Private _NoteRows As String
    Public Property NoteRows() As String
        Get
            Return _NoteRows
        End Get
        Set(value As String)
            SetPropertyValue("NoteRows", _NoteRows, value)
        End Set
    End Property

    Private _PacketNumber As String
    Public Property PacketNumber() As String
        Get
            Return _PacketNumber
        End Get
        Set(value As String)
            SetPropertyValue("PacketNumber", _PacketNumber, value)
        End Set
    End Property

    Private _Weight As Double
    Public Property Weight() As Double
        Get
            Return _Weight
        End Get
        Set(value As Double)
            SetPropertyValue("Weight", _Weight, value)
        End Set
    End Property

    Private _WeightMode As eWeightMode
    Public Property WeightMode() As eWeightMode
        Get
            Return _WeightMode
        End Get
        Set(value As eWeightMode)
            SetPropertyValue("WeightMode", _WeightMode, value)
        End Set
    End Property

    Private _Area As Double
    Public Property Area() As Double
        Get
            Return _Area
        End Get
        Set(value As Double)
            SetPropertyValue("Area", _Area, value)
        End Set
    End Property

    Private _ITransactionNumber As String
    Public Property ITransactionNumber() As String
        Get
            Return _ITransactionNumber
        End Get
        Set(value As String)
            SetPropertyValue("ITransactionNumber", _ITransactionNumber, value)
        End Set
    End Property

    Private _ShipingCode As String
    Public Property ShipingCode() As String
        Get
            Return _ShipingCode
        End Get
        Set(value As String)
            SetPropertyValue("ShipingCode", _ShipingCode, value)
        End Set
    End Property

    ' AUTO FELTÖLTÖTT listához
    Private _row_ListPrice As Double
    ''' <summary>
    ''' NonPersistent: this and the other controlled_* values live only in memory and are zero each
    ''' time a row is loaded. controlled_SumPrice is rebuilt only when one of its inputs is set
    ''' again.
    ''' </summary>
    <NonPersistent()>
    Public Property controlled_ListPrice() As Double
        Get
            Return _row_ListPrice
        End Get
        Set(value As Double)
            SetPropertyValue("controlled_ListPrice", _row_ListPrice, value)
            ' Recomputes with the current QTT_Process and discount percent, using the same loading
            ' and saving guard as QTT_Process.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.controlled_SumPrice = SetRowSumPrice(Me.QTT_Process, value, Me.controlled_DiscountPercent)
            End If
        End Set
    End Property

    Private _row_DiscountPercent As Double
    <NonPersistent()>
    Public Property controlled_DiscountPercent() As Double
        Get
            Return _row_DiscountPercent
        End Get
        Set(value As Double)
            SetPropertyValue("controlled_DiscountPercent", _row_DiscountPercent, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.controlled_SumPrice = SetRowSumPrice(Me.QTT_Process, Me.controlled_ListPrice, value)
            End If
        End Set
    End Property

    Private _row_SumPrice As Double
    ''' <summary>
    ''' Written by the three input setters. A value set here directly is replaced on the next change
    ''' to any input.
    ''' </summary>
    <NonPersistent()>
    Public Property controlled_SumPrice() As Double
        Get
            Return _row_SumPrice
        End Get
        Set(value As Double)
            SetPropertyValue("controlled_SumPrice", _row_SumPrice, value)
        End Set
    End Property

    ''' <summary>
    ''' Fills this row from the header's row_* staging fields. The header and its row_Products must
    ''' not be Nothing, since Units and VAT are read from the product.
    ''' </summary>
    Public Sub AddRows(ByVal _p_DeliveryNoteInHeader As DeliveryNoteInHeader)

        Me.DeliveryNoteInHeader = _p_DeliveryNoteInHeader
        Me.Products = _p_DeliveryNoteInHeader.row_Products
        Me.Units = _p_DeliveryNoteInHeader.row_Products.Units
        Me.VAT = _p_DeliveryNoteInHeader.row_Products.VAT

        Me.QTT = _p_DeliveryNoteInHeader.row_QTT

        Me.ListPriceHUF = _p_DeliveryNoteInHeader.row_ListPriceHUF
        Me.ListPriceDEV = _p_DeliveryNoteInHeader.row_ListPriceDEV

        ' The header's percent becomes a per-unit amount. For example, a list price of 2000 at 15
        ' percent gives 2000 * 0.15 = 300, which the SumPrice properties subtract from the list
        ' price.
        Me.DiscountPriceDEV = _p_DeliveryNoteInHeader.row_ListPriceDEV * (_p_DeliveryNoteInHeader.row_DiscountPercent / 100)
        Me.DiscountPriceHUF = _p_DeliveryNoteInHeader.row_ListPriceHUF * (_p_DeliveryNoteInHeader.row_DiscountPercent / 100)

        Me.OrderOutRows = _p_DeliveryNoteInHeader.row_OrderOutRows

        ' RowIndex is the header's row count at this point, read after the header reference above
        ' has been set. Moving this line can change which count is taken.
        Me.RowIndex = _p_DeliveryNoteInHeader.DeliveryNoteInrows.Count

        Me.PacketNumber = _p_DeliveryNoteInHeader.row_PacketNumber
        Me.Weight = _p_DeliveryNoteInHeader.row_Weight
        Me.WeightMode = _p_DeliveryNoteInHeader.row_WeightMode

    End Sub

    ''' <summary>
    ''' Computes quantity times list price less the percent discount, with no rounding. For example,
    ''' QTT_Process 4, a list price of 250 and 10 percent give 1000 - 100 = 900. A zero quantity or
    ''' price gives zero.
    ''' </summary>
    Private Function SetRowSumPrice(ByVal pQTT_Process As Double, prow_ListPrice As Double, prow_DiscountPercent As Double) As Double
        Return (pQTT_Process * prow_ListPrice) - ((pQTT_Process * prow_ListPrice) * (prow_DiscountPercent / 100))

    End Function

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property DeliveryNoteInRRFC() As XPCollection(Of DeliveryNoteInRRFC)
        Get
            ' A new collection is built on every read. InTransaction evaluation also matches
            ' DeliveryNoteInRRFC objects in this session that are not yet committed, selected by
            ' their DeliveryNoteInRows reference being this row.
            Return New XPCollection(Of DeliveryNoteInRRFC)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("DeliveryNoteInRows=?", Me))
        End Get
    End Property

End Class
