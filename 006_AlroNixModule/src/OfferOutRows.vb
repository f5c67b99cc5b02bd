' Persistent line of an outgoing offer, linked to its OfferOutHeader, holding list prices,
' discount amounts, final unit prices and line sums in HUF and in the header's other currency.
' RecalculateRow derives discount amounts and sums from list price, DiscountPercent and QTT.
' RecalculateRow2 works the other way, deriving DiscountPercent from the final unit price in the
' header's currency. Setting QTT runs RecalculateRow, and setting a final price runs both unless
' the session is loading or saving or CanChangeProperty is False. AddRows fills a new row from the
' header's row_* fields, with CanChangeProperty switched off while it does so.
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Controllers
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.ViewVariantsModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Xpo
Imports DevExpress.XtraScheduler
Imports Newtonsoft.Json
Imports System.Linq
Imports DevExpress.Persistent.Base.General
Imports DevExpress.XtraEditors

''' <summary>
''' Disables the InsertServicesToOfferOut and aImportRecipe actions whenever the row's header
''' reports IsEditable = False.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
<Appearance("Disable InsertServicesToOfferOut and aImportRecipe", AppearanceItemType.Action, "OfferOutHeader.IsEditable = False", TargetItems:="InsertServicesToOfferOut;aImportRecipe", Enabled:=False)> _
Public Class OfferOutRows
    Inherits BaseObject

    Private _OfferOutHeader As OfferOutHeader
    Private _RowType As eRowType
    Private _RowGroup1 As String
    Private _RowGroup2 As String
    Private _Product As Products
    Private _Installation As Installation
    Private _RowIndex As Long
    Private _CustomsTariffs As CustomsTariffs
    Private _ShortName As String
    Private _Description As String
    Private _DescriptionPrivate As String
    ''' <summary>
    ''' Price, discount and quantity fields start at zero, so RecalculateRow on a fresh row yields
    ''' zero sums.
    ''' </summary>
    Private _ListPriceHUF As Double = 0
    Private _ListPriceDEV As Double = 0
    Private _DiscountPriceHUF As Double = 0
    Private _DiscountPriceDEV As Double = 0
    Private _DiscountPercent As Double = 0
    Private _QTT As Double = 0
    Private _Units As Units
    Private _QualityOption As QualityOption
    Private _VAT As VAT
    Private _SumPriceHUF As Double
    Private _SumPriceDEV As Double
    Private _FinalPriceDEV As Double
    Private _FinalPriceHUF As Double
    Private _OfferInRows As OfferInRows
    Private _Recipe As Recipe
    ''' <summary>
    ''' Guard flag: while it is False, the FinalPriceHUF and FinalPriceDEV setters skip
    ''' recalculation. AddRows clears it for the duration of the fill.
    ''' </summary>
    Private _CanChangeProperty As Boolean = True

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Link to the owning offer header. RecalculateRow2 reads the currency through it and AddRows
    ''' counts the header's rows, so it must be set before either runs.
    ''' </summary>
    <Association("OfferOutHeader", GetType(OfferOutHeader))> _
    Public Property OfferOutHeader() As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(value As OfferOutHeader)
            SetPropertyValue("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property

    Public Property RowType() As eRowType
        Get
            Return _RowType
        End Get
        Set(value As eRowType)
            SetPropertyValue("RowType", _RowType, value)
        End Set
    End Property

    ''' <summary>
    ''' Required only when validation runs in the aTotable_OfferOut context, not on an ordinary
    ''' save.
    ''' </summary>
    <RuleRequiredField("", "aTotable_OfferOut")>
    Public Property Product() As Products
        Get
            Return _Product
        End Get
        Set(value As Products)
            SetPropertyValue("Product", _Product, value)

            ' Clearing the product returns here, so the previous ShortName and list price stay on
            ' the row.
            If value Is Nothing Then Return
            ' Writes the backing fields directly and raises OnChanged by hand, so no setter logic
            ' runs. Only the HUF list price comes from the product; ListPriceDEV is left as it
            ' was.
            _ShortName = value.ShortName
            _ListPriceHUF = value.ListPriceOutHUF
            OnChanged("ShortName")
            OnChanged("ListPriceHUF")

        End Set
    End Property


    Public Property Installation() As Installation
        Get
            Return _Installation
        End Get
        Set(value As Installation)
            SetPropertyValue("Installation", _Installation, value)
        End Set
    End Property


    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(value As String)
            SetPropertyValue("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(value As String)
            SetPropertyValue("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Public Property CustomsTariffs() As CustomsTariffs
        Get
            Return _CustomsTariffs
        End Get
        Set(value As CustomsTariffs)
            SetPropertyValue("CustomsTariffs", _CustomsTariffs, value)
        End Set
    End Property


    <Size(255)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property


    <Size(-1)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property


    <Size(-1)>
    Public Property DescriptionPrivate() As String
        Get
            Return _DescriptionPrivate
        End Get
        Set(value As String)
            SetPropertyValue("DescriptionPrivate", _DescriptionPrivate, value)
        End Set
    End Property

    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("ListPriceHUF", _ListPriceHUF, value)
        End Set
    End Property

    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("ListPriceDEV", _ListPriceDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' The setter only stores the value; discount amounts and sums follow once QTT or a final price
    ''' is set, or RecalculateRow is called.
    ''' </summary>
    <ImmediatePostData>
    Public Property DiscountPercent() As Double
        Get
            Return _DiscountPercent
        End Get
        Set(value As Double)
            SetPropertyValue("DiscountPercent", _DiscountPercent, value)

        End Set
    End Property

    ''' <summary>
    ''' On save, the quantity must be present and between 0.001 and 999999999.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)>
    <RuleRange("", DefaultContexts.Save, 0.001, 999999999)>
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(value As Double)
            SetPropertyValue("QTT", _QTT, value)
            ' Recomputes sums from the current list prices and percent. In AddRows, QTT is set
            ' before the prices, so the later explicit RecalculateRow call is what produces the
            ' correct sums.
            RecalculateRow()
        End Set
    End Property

    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(value As Units)
            SetPropertyValue("Units", _Units, value)
        End Set
    End Property

    Public Property QualityOption() As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(value As QualityOption)
            SetPropertyValue("QualityOption", _QualityOption, value)
        End Set
    End Property

    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property

    Public Property FinalPriceDEV() As Double
        Get
            Return _FinalPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("FinalPriceDEV", _FinalPriceDEV, value)
            ' Values written by the persistence layer while loading or saving are stored as they
            ' are, without seeding the list price or rederiving the discount.
            If Session.IsObjectsLoading Or Session.IsObjectsSaving Then Return
            ' The first final price seeds an empty list price. For example, ListPriceDEV 0 and
            ' FinalPriceDEV 40 gives ListPriceDEV 40, and in a non-HUF offer RecalculateRow2 then
            ' yields 100 - 40/40*100 = 0 percent.
            If ListPriceDEV = 0 Then ListPriceDEV = value
            If Me.CanChangeProperty = True Then
                ' The percent is computed first and the sums second, so the sums use the new
                ' percent. In a HUF offer with ListPriceHUF 1000, setting FinalPriceHUF 800 gives
                ' DiscountPercent 20, DiscountPriceHUF 200 and SumPriceHUF 800 × QTT.
                RecalculateRow2()
                RecalculateRow()
            End If
        End Set
    End Property

    Public Property FinalPriceHUF() As Double
        Get
            Return _FinalPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("FinalPriceHUF", _FinalPriceHUF, value)
            If Session.IsObjectsLoading Or Session.IsObjectsSaving Then Return
            ' Uses the same seeding and ordering as FinalPriceDEV. RecalculateRow2 picks prices by
            ' the header currency, not by which final price changed, so in a non-HUF offer this
            ' edit rederives the percent from the DEV prices.
            If ListPriceHUF = 0 Then ListPriceHUF = value
            If Me.CanChangeProperty = True Then
                RecalculateRow2()
                RecalculateRow()
            End If

        End Set
    End Property

    Public Property SumPriceHUF() As Double
        Get
            Return _SumPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("SumPriceHUF", _SumPriceHUF, value)
        End Set
    End Property

    Public Property SumPriceDEV() As Double
        Get
            Return _SumPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("SumPriceDEV", _SumPriceDEV, value)
        End Set
    End Property

    <Browsable(False)>
    Public Property DiscountPriceHUF() As Double
        Get
            Return _DiscountPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("DiscountPriceHUF", _DiscountPriceHUF, value)
        End Set
    End Property

    <Browsable(False)>
    Public Property DiscountPriceDEV() As Double
        Get
            Return _DiscountPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("DiscountPriceDEV", _DiscountPriceDEV, value)
        End Set
    End Property

    Public Property OfferInRows() As OfferInRows
        Get
            Return _OfferInRows
        End Get
        Set(value As OfferInRows)
            SetPropertyValue("OfferInRows", _OfferInRows, value)
        End Set
    End Property

    Public Property Recipe() As Recipe
        Get
            Return _Recipe
        End Get
        Set(value As Recipe)
            SetPropertyValue("Recipe", _Recipe, value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the UI; AddRows toggles it around its fill.
    ''' </summary>
    <Browsable(False)> Public Property CanChangeProperty() As Boolean
        Get
            Return _CanChangeProperty
        End Get
        Set(value As Boolean)
            SetPropertyValue("CanChangeProperty", _CanChangeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Applies one DiscountPercent to both currencies independently. For example, ListPriceDEV 50,
    ''' DiscountPercent 10 and QTT 3 give DiscountPriceDEV 5 and SumPriceDEV (50 - 5) × 3 = 135.
    ''' </summary>
    Public Sub RecalculateRow()
        'DiscountPoercent alapján újrakalkuláljuk a sort
        DiscountPriceDEV = ListPriceDEV * (DiscountPercent / 100)
        DiscountPriceHUF = ListPriceHUF * (DiscountPercent / 100)
        SumPriceDEV = ((ListPriceDEV - DiscountPriceDEV) * QTT)
        SumPriceHUF = ((ListPriceHUF - DiscountPriceHUF) * QTT)
    End Sub
    ''' <summary>
    ''' Inverse of RecalculateRow for the header's currency: the percent is 100 minus the final
    ''' price as a share of the list price. OfferOutHeader and its CurrencyName must be non-null. A
    ''' zero list price leaves the percent unchanged, avoiding division by zero. A final price above
    ''' the list price gives a negative percent; for example, 120 against 100 yields -20.
    ''' </summary>
    Public Sub RecalculateRow2()
        If Me.OfferOutHeader.CurrencyName.ShortName = "HUF" Then
            If Not ListPriceHUF = 0 Then DiscountPercent = 100 - ((FinalPriceHUF / ListPriceHUF) * 100)
        Else
            If Not ListPriceDEV = 0 Then DiscountPercent = 100 - ((FinalPriceDEV / ListPriceDEV) * 100)
        End If
    End Sub

    ''' <summary>
    ''' Copies the header's row_* staging values into this row according to row_RowType. Each of the
    ''' three handled types has its own branch; any other type only sets the header and RowIndex.
    ''' </summary>
    Public Sub AddRows(_p_OfferOutHeader As OfferOutHeader)
        ' Switched off so the FinalPrice assignments below do not rederive DiscountPercent from
        ' values this method has just computed.
        Me.CanChangeProperty = False
        Me.OfferOutHeader = _p_OfferOutHeader

        If _p_OfferOutHeader.row_RowType = eRowType.IsInstallation Then
            Me.Installation = _p_OfferOutHeader.row_Installation
            Me.RowType = _p_OfferOutHeader.row_RowType
            Me.QTT = _p_OfferOutHeader.row_QTT
            ' Installation rows always get the 'DB' unit, found by ShortName. Other rows take
            ' row_Units, and product rows take the product's own Units and VAT.
            Me.Units = Me.Session.FindObject(Of Units)(CriteriaOperator.Parse("ShortName='DB'"))
            Me.ListPriceHUF = _p_OfferOutHeader.row_ListPriceHUF
            Me.ListPriceDEV = _p_OfferOutHeader.row_ListPriceDEV
            Me.DiscountPercent = _p_OfferOutHeader.row_DiscountPercent
            Me.RowGroup1 = _p_OfferOutHeader.row_RowGroup1
            Me.RowGroup2 = _p_OfferOutHeader.row_RowGroup2
            Me.VAT = _p_OfferOutHeader.row_VAT
            RecalculateRow()
            ' The final unit price is list price minus discount; for example, 1000 at 15 percent
            ' gives 850. With the guard off, the setter still seeds a zero list price but skips
            ' recalculation.
            Me.FinalPriceDEV = Me.ListPriceDEV - Me.DiscountPriceDEV
            Me.FinalPriceHUF = Me.ListPriceHUF - Me.DiscountPriceHUF
        End If

        If _p_OfferOutHeader.row_RowType = eRowType.IsOther Then
            Me.ShortName = _p_OfferOutHeader.row_ShortName
            Me.RowType = _p_OfferOutHeader.row_RowType
            Me.QTT = _p_OfferOutHeader.row_QTT
            Me.Units = _p_OfferOutHeader.row_Units
            Me.ListPriceHUF = _p_OfferOutHeader.row_ListPriceHUF
            Me.ListPriceDEV = _p_OfferOutHeader.row_ListPriceDEV
            Me.DiscountPercent = _p_OfferOutHeader.row_DiscountPercent
            Me.Description = _p_OfferOutHeader.row_Description
            Me.VAT = _p_OfferOutHeader.row_VAT
            Me.RowGroup1 = _p_OfferOutHeader.row_RowGroup1
            Me.RowGroup2 = _p_OfferOutHeader.row_RowGroup2
            RecalculateRow()
            Me.FinalPriceDEV = Me.ListPriceDEV - Me.DiscountPriceDEV
            Me.FinalPriceHUF = Me.ListPriceHUF - Me.DiscountPriceHUF
        End If

        If _p_OfferOutHeader.row_RowType = eRowType.IsProduct Then
            ' The Product setter copies the product's ShortName and HUF list price, but the
            ' header's row_ListPriceHUF assigned below overwrites that price.
            Me.Product = _p_OfferOutHeader.row_Products
            Me.RowType = _p_OfferOutHeader.row_RowType
            Me.QTT = _p_OfferOutHeader.row_QTT

            ' row_Products must be non-null here, since its Units and VAT are read directly.
            Me.Units = _p_OfferOutHeader.row_Products.Units
            Me.ListPriceHUF = _p_OfferOutHeader.row_ListPriceHUF
            Me.ListPriceDEV = _p_OfferOutHeader.row_ListPriceDEV
            Me.DiscountPercent = _p_OfferOutHeader.row_DiscountPercent

            Me.VAT = _p_OfferOutHeader.row_Products.VAT
            Me.RowGroup1 = _p_OfferOutHeader.row_RowGroup1
            Me.RowGroup2 = _p_OfferOutHeader.row_RowGroup2

            RecalculateRow()
            Me.FinalPriceDEV = Me.ListPriceDEV - Me.DiscountPriceDEV
            Me.FinalPriceHUF = Me.ListPriceHUF - Me.DiscountPriceHUF
        End If

        ' RowIndex is the header's row count minus one, or 0 for an empty collection; for example,
        ' a count of 3 gives 2.
        If _p_OfferOutHeader.OfferOutRows.Count = 0 Then
            Me.RowIndex = 0
        Else : Me.RowIndex = _p_OfferOutHeader.OfferOutRows.Count - 1
        End If
        ' Restored only on normal exit; an exception above leaves the guard False, and later
        ' final-price edits would then not recalculate.
        Me.CanChangeProperty = True

    End Sub

End Class
