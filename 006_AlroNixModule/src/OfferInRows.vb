' Persistent line item of an offer, linked to one OfferInHeader through the OfferInHeader
' association and holding an installation, a product or a free-form entry. AddRows fills a fresh
' row from the header's row_ staging values, choosing which fields to copy by row_RowType, and
' then sets RowIndex from the header's current row count. The QTT, FinalPriceDEV and FinalPriceHUF
' setters keep SumPriceDEV and SumPriceHUF equal to quantity times unit price. They do this only
' while the session is neither loading nor saving, so stored sums are read back unchanged.
' RemoveRows deletes the row through its session.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports System.ComponentModel
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
''' <summary>
''' The row cannot be created on its own from the UI, and the appearance rule disables the
''' InsertServicesToOfferIN action whenever the linked header's IsEditable is False.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
<Appearance("Disable InsertServicesToOfferOut", AppearanceItemType.Action, "OfferInHeader.IsEditable = False", TargetItems:="InsertServicesToOfferIN", Enabled:=False)> _
Public Class OfferInRows
    Inherits BaseObject

    Private _OfferInHeader As OfferInHeader
    Private _RowType As eRowType
    Private _RowGroup1 As String
    Private _RowGroup2 As String
    Private _Product As Products
    Private _Installation As Installation
    Private _RowIndex As Long
    Private _ShortName As String
    Private _Description As String
    Private _DescriptionPrivate As String
    ''' <summary>
    ''' Starts at zero, which lies outside the save range on QTT, so a row saved without a quantity
    ''' fails validation.
    ''' </summary>
    Private _QTT As Double = 0.0
    Private _QualityOption As QualityOption
    Private _Units As Units
    Private _VAT As VAT
    Private _DateAcknowledgement As Date
    Private _SumPriceHUF As Double
    Private _SumPriceDEV As Double
    Private _FinalPriceDEV As Double
    Private _FinalPriceHUF As Double

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    <Association("OfferInHeader")> _
    Public Property OfferInHeader As OfferInHeader
        Get
            Return _OfferInHeader
        End Get
        Set(ByVal value As OfferInHeader)
            SetPropertyValue(Of OfferInHeader)("OfferInHeader", _OfferInHeader, value)
        End Set
    End Property
    Public Property RowType As eRowType
        Get
            Return _RowType
        End Get
        Set(ByVal value As eRowType)
            SetPropertyValue(Of eRowType)("RowType", _RowType, value)
        End Set
    End Property
    Public Property RowGroup1 As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property
    Public Property RowGroup2 As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    ''' <summary>
    ''' Product is required only when RowType equals 0, and only when validation runs in the
    ''' aToTable_OfferIn_Contexts context.
    ''' </summary>
    <RuleRequiredField("", "aToTable_OfferIn_Contexts", TargetCriteria:="RowType=0")> _
    Public Property Product As Products
        Get
            Return _Product
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Product", _Product, value)
        End Set
    End Property
    Public Property Installation As Installation
        Get
            Return _Installation
        End Get
        Set(ByVal value As Installation)
            SetPropertyValue(Of Installation)("Installation", _Installation, value)
        End Set
    End Property

    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property
    <Size(255)> _
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
    <Size(SizeAttribute.Unlimited)> _
    Public Property DescriptionPrivate As String
        Get
            Return _DescriptionPrivate
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DescriptionPrivate", _DescriptionPrivate, value)
        End Set
    End Property
    ''' <summary>
    ''' On save the quantity must lie between 0.001 and 999999999, so zero and negative amounts are
    ''' rejected.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)> _
    <RuleRange("", DefaultContexts.Save, 0.001, 999999999)> _
    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
            ' The sums are not recomputed while XPO loads or saves objects, so reading a row does
            ' not overwrite its stored sums with values computed from half-loaded fields. Example:
            ' QTT 3 with FinalPriceDEV 10 and FinalPriceHUF 4000 gives sums of 30 and 12000.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.SumPriceDEV = Me.QTT * Me.FinalPriceDEV
                Me.SumPriceHUF = Me.QTT * Me.FinalPriceHUF
            End If
        End Set
    End Property

    Public Property Units As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue(Of Units)("Units", _Units, value)
        End Set
    End Property
    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property
    Public Property QualityOption As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property

    Public Property DateAcknowledgement As Date
        Get
            Return _DateAcknowledgement
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateAcknowledgement", _DateAcknowledgement, value)
        End Set
    End Property

    Public Property SumPriceHUF As Double
        Get
            Return _SumPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceHUF", _SumPriceHUF, value)
        End Set
    End Property
    Public Property SumPriceDEV As Double
        Get
            Return _SumPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumPriceDEV", _SumPriceDEV, value)
        End Set
    End Property

    Public Property FinalPriceDEV As Double
        Get
            Return _FinalPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FinalPriceDEV", _FinalPriceDEV, value)
            ' Only the DEV sum depends on this price, so the HUF sum is left unchanged.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.SumPriceDEV = Me.QTT * Me.FinalPriceDEV
            End If
        End Set
    End Property

    Public Property FinalPriceHUF As Double
        Get
            Return _FinalPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FinalPriceHUF", _FinalPriceHUF, value)
            ' Same guard and calculation as the DEV setter, applied to the HUF column.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.SumPriceHUF = Me.QTT * Me.FinalPriceHUF
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigns the header first so the row joins that header's association, then copies the
    ''' header's row_ values for the matching row type. All three branches test the same value, so
    ''' at most one runs, and any other row type sets only the header and RowIndex. The header must
    ''' not be Nothing, because its members are read without a check.
    ''' </summary>
    Public Sub AddRows(ByVal _p_OfferInHeader As OfferInHeader)

        Me.OfferInHeader = _p_OfferInHeader
        If _p_OfferInHeader.row_RowType = eRowType.IsInstallation Then
            Me.Installation = _p_OfferInHeader.row_Installation
            Me.RowType = _p_OfferInHeader.row_RowType
            ' QTT is set before the prices, so the later price setters compute the sums with the
            ' new quantity.
            Me.QTT = _p_OfferInHeader.row_QTT
            ' Installation rows use the Units record whose ShortName is DB instead of row_Units.
            ' If no such record exists, FindObject returns Nothing and the row has no unit.
            Me.Units = Me.Session.FindObject(Of Units)(CriteriaOperator.Parse("ShortName='DB'"))
            Me.RowGroup1 = _p_OfferInHeader.row_RowGroup1
            Me.RowGroup2 = _p_OfferInHeader.row_RowGroup2
            Me.VAT = _p_OfferInHeader.row_VAT
            Me.FinalPriceDEV = _p_OfferInHeader.row_FinalPriceDEV
            Me.FinalPriceHUF = _p_OfferInHeader.row_FinalPriceHUF
            ' These lines repeat what the price setters already computed. They also fill the sums
            ' when the session is loading or saving, where the setters skip the calculation.
            Me.SumPriceDEV = Me.FinalPriceDEV * Me.QTT
            Me.SumPriceHUF = Me.FinalPriceHUF * Me.QTT
        End If

        ' Free-form rows take their name, description and units straight from the header, since no
        ' product or installation supplies them.
        If _p_OfferInHeader.row_RowType = eRowType.IsOther Then
            Me.ShortName = _p_OfferInHeader.row_ShortName
            Me.RowType = _p_OfferInHeader.row_RowType
            Me.QTT = _p_OfferInHeader.row_QTT
            Me.Units = _p_OfferInHeader.row_Units
            Me.Description = _p_OfferInHeader.row_Description
            Me.VAT = _p_OfferInHeader.row_VAT
            Me.RowGroup1 = _p_OfferInHeader.row_RowGroup1
            Me.RowGroup2 = _p_OfferInHeader.row_RowGroup2
            Me.FinalPriceDEV = _p_OfferInHeader.row_FinalPriceDEV
            Me.FinalPriceHUF = _p_OfferInHeader.row_FinalPriceHUF
            Me.SumPriceDEV = Me.FinalPriceDEV * Me.QTT
            Me.SumPriceHUF = Me.FinalPriceHUF * Me.QTT
        End If

        If _p_OfferInHeader.row_RowType = eRowType.IsProduct Then
            Me.Product = _p_OfferInHeader.row_Products
            Me.RowType = _p_OfferInHeader.row_RowType
            Me.QTT = _p_OfferInHeader.row_QTT
            Me.Units = _p_OfferInHeader.row_Units
            ' VAT comes from the chosen product rather than from row_VAT, so row_Products must be
            ' set or this line throws a NullReferenceException.
            Me.VAT = _p_OfferInHeader.row_Products.VAT
            Me.RowGroup1 = _p_OfferInHeader.row_RowGroup1
            Me.RowGroup2 = _p_OfferInHeader.row_RowGroup2
            Me.FinalPriceDEV = _p_OfferInHeader.row_FinalPriceDEV
            Me.FinalPriceHUF = _p_OfferInHeader.row_FinalPriceHUF
            Me.SumPriceDEV = Me.FinalPriceDEV * Me.QTT
            Me.SumPriceHUF = Me.FinalPriceHUF * Me.QTT
        End If

        ' RowIndex is the collection count minus one, with zero as the floor: counts of 0 and 1
        ' both give 0, and a count of 4 gives 3.
        If _p_OfferInHeader.OfferInRows.Count = 0 Then
            Me.RowIndex = 0
        Else
            Me.RowIndex = _p_OfferInHeader.OfferInRows.Count - 1
        End If

    End Sub

    ''' <summary>
    ''' Removal goes through the persistent object's Delete, so the session handles it like any
    ''' other XPO deletion.
    ''' </summary>
    Public Sub RemoveRows()
        Me.Delete()
    End Sub
End Class
