' Defines a price list (Pricing) with four kinds of child rows, and the lookup that turns a
' product and a quantity into a net unit price, plus two small objects for picking stock rows.
' Each child class points back to its Pricing through a named XPO association, and Pricing exposes
' the matching collections that the two GetCurrentPriceNetto functions scan. Both functions try
' opportunity discounts, then fixed prices, then volume-staged prices, then product-group
' discounts, and return the first match. If nothing matches, they fall back to the product's list
' price. The HUF and DEV variants differ only in which list prices and which currency rows they
' read. ProductFinderFIFO gathers the ProductSelectedFIFO rows that share its MasterKey.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Data.Filtering

''' <summary>
''' Discount row tied to a CRM opportunity. It is consulted only when an opportunity is passed to
''' the price functions, and then before every other kind of row.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class PricingCRM
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    Private _Pricing As Pricing
    <Association("Pricing-PricingCRM", GetType(Pricing))>
    Public Property Pricing() As Pricing
        Get
            Return _Pricing
        End Get
        Set(ByVal value As Pricing)
            SetPropertyValue("Pricing", _Pricing, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save. The price functions match it by reference against the opportunity they are
    ''' given.
    ''' </summary>
    Private _CRM_Opportunities As CRM_Opportunities
    <RuleRequiredField("PricingCRM-CRM_Opportunities", DefaultContexts.Save)>
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property
    ''' <summary>
    ''' Optional. When Nothing, the discount covers every product for the opportunity. Otherwise it
    ''' covers only products whose ProductGroups is this exact group, because the CRM check does not
    ''' walk up to parent groups.
    ''' </summary>
    Private _ProductsGroups As ProductsGroups
    Public Property ProductsGroups() As ProductsGroups
        Get
            Return _ProductsGroups
        End Get
        Set(ByVal value As ProductsGroups)
            SetPropertyValue("ProductsGroups", _ProductsGroups, value)
        End Set
    End Property
    Private _DiscountPercent As Double
    ''' <summary>
    ''' The range starts just above zero, so a zero discount fails validation. 100 is allowed and
    ''' yields a price of 0.
    ''' </summary>
    <RuleRange("PricingCRM-DiscountPercent", DefaultContexts.Save, 0.00000001, 100)>
    Public Property DiscountPercent() As Double
        Get
            Return _DiscountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DiscountPercent", _DiscountPercent, value)
        End Set
    End Property

End Class

''' <summary>
''' Percentage discount for a product group, or for all products when ProductsGroups is Nothing. It
''' applies to the group itself and to any group below it in the Parent chain.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class PricingProductsGroups
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    Private _Pricing As Pricing
    <Association("Pricing-PricingProductsGroups", GetType(Pricing))>
    Public Property Pricing() As Pricing
        Get
            Return _Pricing
        End Get
        Set(ByVal value As Pricing)
            SetPropertyValue("Pricing", _Pricing, value)
        End Set
    End Property

    Private _ProductsGroups As ProductsGroups
    Public Property ProductsGroups() As ProductsGroups
        Get
            Return _ProductsGroups
        End Get
        Set(ByVal value As ProductsGroups)
            SetPropertyValue("ProductsGroups", _ProductsGroups, value)
        End Set
    End Property
    Private _DiscountPercent As Double
    <RuleRange("PricingProductsGroups-DiscountPercent", DefaultContexts.Save, 0.00000001, 100)>
    Public Property DiscountPercent() As Double
        Get
            Return _DiscountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DiscountPercent", _DiscountPercent, value)
        End Set
    End Property

End Class

''' <summary>
''' Volume-tiered fixed price for one product, used only when the requested quantity lies between
''' VolumeFrom and VolumeTo, both bounds included. Example: with HUF tiers 1–10 at 500 and 11–100 at
''' 450, a quantity of 10 gets 500 and 11 gets 450. A quantity of 10.5 matches neither and falls
''' through to the group discounts.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class PricingFixStaged
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    Private _Pricing As Pricing
    <Association("Pricing-PricingFixStaged", GetType(Pricing))>
    Public Property Pricing() As Pricing
        Get
            Return _Pricing
        End Get
        Set(ByVal value As Pricing)
            SetPropertyValue("Pricing", _Pricing, value)
        End Set
    End Property

    Private _VolumeFrom As Double
    <RuleRequiredField("PricingFixStaged-VolumeFrom", DefaultContexts.Save)>
    Public Property VolumeFrom() As Double
        Get
            Return _VolumeFrom
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("VolumeFrom", _VolumeFrom, value)
        End Set
    End Property
    ''' <summary>
    ''' A row whose VolumeFrom exceeds VolumeTo matches no quantity, since the lookup needs both
    ''' bounds to hold at once.
    ''' </summary>
    Private _VolumeTo As Double
    <RuleRequiredField("PricingFixStaged-VolumeTo", DefaultContexts.Save)>
    Public Property VolumeTo() As Double
        Get
            Return _VolumeTo
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("VolumeTo", _VolumeTo, value)
        End Set
    End Property
    ''' <summary>
    ''' Matched by reference against the product object passed to the price functions.
    ''' </summary>
    Private _Products As Products
    <RuleRequiredField("PricingFixStaged-Products", DefaultContexts.Save)>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    ''' <summary>
    ''' Decides which price function reads the row. The HUF lookup takes only rows whose currency
    ''' ShortName is "HUF", and the DEV lookup takes every other currency.
    ''' </summary>
    Private _CurrencyName As CurrencyName
    <RuleRequiredField("PricingFixStaged-CurrencyName", DefaultContexts.Save)>
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    ''' <summary>
    ''' The lower bound sits just above zero, so a net price of zero cannot be saved.
    ''' Double.MaxValue leaves no practical upper limit.
    ''' </summary>
    Private _PriceNetto As Double
    <RuleRange("PricingFixStaged-PriceNetto", DefaultContexts.Save, 0.00000001, Double.MaxValue)>
    Public Property PriceNetto() As Double
        Get
            Return _PriceNetto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceNetto", _PriceNetto, value)
        End Set
    End Property

End Class

''' <summary>
''' Fixed net price for one product, regardless of quantity. It is checked after opportunity
''' discounts and before volume tiers, so it overrides any tier for the same product and currency.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class PricingFix
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    Private _Pricing As Pricing
    <Association("Pricing-PricingFix", GetType(Pricing))>
    Public Property Pricing() As Pricing
        Get
            Return _Pricing
        End Get
        Set(ByVal value As Pricing)
            SetPropertyValue("Pricing", _Pricing, value)
        End Set
    End Property

    Private _Products As Products
    <RuleRequiredField("PricingFix-Products", DefaultContexts.Save)>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    <RuleRequiredField("PricingFix-CurrencyName", DefaultContexts.Save)>
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    Private _PriceNetto As Double
    <RuleRange("PricingFix-PriceNetto", DefaultContexts.Save, 0.00000001, Double.MaxValue)>
    Public Property PriceNetto() As Double
        Get
            Return _PriceNetto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceNetto", _PriceNetto, value)
        End Set
    End Property

End Class

''' <summary>
''' Price list whose display text is ShortName. The partner type decides whether discounts start
''' from the ListPriceIn or the ListPriceOut prices of a product.
''' </summary>
<DefaultClassOptions, NavigationItem("BusinessStocks"), DefaultProperty("ShortName")>
Public Class Pricing
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub
    Private _ShortName As String
    <RuleRequiredField("Pricing-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Only ePayabels is tested. That value selects the ListPriceIn prices, and any other value
    ''' selects the ListPriceOut prices.
    ''' </summary>
    Private _PartnerType As ePartnerType
    <RuleRequiredField("Pricing-PartnerType", DefaultContexts.Save)>
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue("PartnerType", _PartnerType, value)
        End Set
    End Property

    ''' <summary>
    ''' Each collection is the other end of the association named on the child's Pricing property,
    ''' so setting a child's Pricing adds it here. The lookups walk these collections in their
    ''' stored order, and the first matching row wins.
    ''' </summary>
    <Association("Pricing-PricingFix", GetType(PricingFix)), VisibleInListView(False)>
    Public ReadOnly Property PricingFix() As XPCollection(Of PricingFix)
        Get
            Return GetCollection(Of PricingFix)("PricingFix")
        End Get
    End Property
    <Association("Pricing-PricingFixStaged", GetType(PricingFixStaged)), VisibleInListView(False)>
    Public ReadOnly Property PricingFixStaged() As XPCollection(Of PricingFixStaged)
        Get
            Return GetCollection(Of PricingFixStaged)("PricingFixStaged")
        End Get
    End Property

    <Association("Pricing-PricingProductsGroups", GetType(PricingProductsGroups)), VisibleInListView(False)>
    Public ReadOnly Property PricingProductsGroups() As XPCollection(Of PricingProductsGroups)
        Get
            Return GetCollection(Of PricingProductsGroups)("PricingProductsGroups")
        End Get
    End Property


    ''' <summary>
    ''' Scanned only when an opportunity is supplied to a price function.
    ''' </summary>
    <Association("Pricing-PricingCRM", GetType(PricingCRM)), VisibleInListView(False)>
    Public ReadOnly Property PricingCRM() As XPCollection(Of PricingCRM)
        Get
            Return GetCollection(Of PricingCRM)("PricingCRM")
        End Get
    End Property


    ''' <summary>
    ''' Returns a net unit price in HUF for a product and quantity under this price list. Rules are
    ''' tried in a fixed order and the first hit returns: opportunity discount, fixed HUF price, HUF
    ''' volume tier, group discount (direct or inherited from a parent group), and finally the
    ''' undiscounted list price. Example: a product with ListPriceOutHUF 2000 and a matching 15%
    ''' group row, on a list that is not ePayabels, gives 2000 - 0.15 * 2000 = 1700.
    ''' </summary>
    Function GetCurrentPriceNettoHUF(ByVal _p_Products As Products, ByVal _p_QTT As Double, Optional ByVal _p_CRM_Opportunities As CRM_Opportunities = Nothing) As Double
        Dim _lc_intX As Integer = 0
        ' Without an opportunity the CRM rows are ignored entirely, even those that have no group.
        If _p_CRM_Opportunities IsNot Nothing Then
            For Each _lc_PricingCRM As PricingCRM In PricingCRM
                ' A row for the opportunity with no group applies to any product and returns at
                ' once. It can therefore shadow a group-specific row for the same opportunity
                ' listed after it.
                If _p_CRM_Opportunities Is _lc_PricingCRM.CRM_Opportunities And _lc_PricingCRM.ProductsGroups Is Nothing Then
                    If Me.PartnerType = ePartnerType.ePayabels Then
                        Return _p_Products.ListPriceInHUF - ((_lc_PricingCRM.DiscountPercent / 100) * _p_Products.ListPriceInHUF)
                    Else
                        Return _p_Products.ListPriceOutHUF - ((_lc_PricingCRM.DiscountPercent / 100) * _p_Products.ListPriceOutHUF)
                    End If
                End If
                ' The group match is by identity with the product's own group, so a row for a
                ' parent group does not apply here.
                If _p_CRM_Opportunities Is _lc_PricingCRM.CRM_Opportunities And _p_Products.ProductGroups Is _lc_PricingCRM.ProductsGroups Then
                    If Me.PartnerType = ePartnerType.ePayabels Then
                        Return _p_Products.ListPriceInHUF - ((_lc_PricingCRM.DiscountPercent / 100) * _p_Products.ListPriceInHUF)
                    Else
                        Return _p_Products.ListPriceOutHUF - ((_lc_PricingCRM.DiscountPercent / 100) * _p_Products.ListPriceOutHUF)
                    End If
                End If
            Next
        End If
        ' A fixed row for the product in another currency is skipped rather than returned, and the
        ' scan continues to the next row.
        For Each _lc_PricingFix As PricingFix In PricingFix
            If _lc_PricingFix.Products Is _p_Products Then
                If _lc_PricingFix.CurrencyName.ShortName = "HUF" Then
                    Return _lc_PricingFix.PriceNetto
                End If
            End If
        Next
        For Each _lc_PricingFixStaged As PricingFixStaged In PricingFixStaged
            If _lc_PricingFixStaged.Products Is _p_Products Then
                ' Both bounds are inclusive. When adjacent tiers share a boundary value, the tier
                ' stored first wins for that exact quantity.
                If _p_QTT >= _lc_PricingFixStaged.VolumeFrom And _p_QTT <= _lc_PricingFixStaged.VolumeTo Then

                    ' An in-range tier in another currency does not return, so the scan moves on
                    ' to later rows.
                    If _lc_PricingFixStaged.CurrencyName.ShortName = "HUF" Then
                        Return _lc_PricingFixStaged.PriceNetto
                    End If
                Else
                    _lc_intX = _lc_intX + 1
                End If
                If _lc_intX >= PricingFixStaged.Count Then
                    Exit For
                End If
            End If
        Next


        ' Reached only when no opportunity, fixed or tier row produced a price.
        For Each _lc_PricingProductsGroups As PricingProductsGroups In PricingProductsGroups

            ' A row with no group is a catch-all discount. Because it returns immediately, rows
            ' after it are never seen, whatever their group.
            If _lc_PricingProductsGroups.ProductsGroups Is Nothing Then


                If Me.PartnerType = ePartnerType.ePayabels Then
                    Return _p_Products.ListPriceInHUF - ((_lc_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceInHUF)
                Else
                    Return _p_Products.ListPriceOutHUF - ((_lc_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceOutHUF)
                End If
            End If


            ' A row for the product's own group applies directly. Otherwise, if the row's group is
            ' an ancestor of the product's group, the recursive helper applies this row's
            ' discount. In this loop a product with no group matches only catch-all rows, since
            ' HasParentProductsGroups returns False for Nothing.
            If _lc_PricingProductsGroups.ProductsGroups Is _p_Products.ProductGroups Then

                If Me.PartnerType = ePartnerType.ePayabels Then
                    Return _p_Products.ListPriceInHUF - ((_lc_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceInHUF)
                Else
                    Return _p_Products.ListPriceOutHUF - ((_lc_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceOutHUF)
                End If
            ElseIf HasParentProductsGroups(_p_Products.ProductGroups, _lc_PricingProductsGroups.ProductsGroups) Then
                ' HasParentProductsGroups has already confirmed that the row's group lies above
                ' the product's group, so the walk reaches it. Example: product in group C, C's
                ' parent B, B's parent A, and a row for A. The helper steps from C to B, then
                ' finds A as B's parent and applies the discount.
                Return RecurziveProductsGroupsHUF(_p_Products, _lc_PricingProductsGroups, _p_Products.ProductGroups)
            End If

        Next

        ' No rule matched, so the undiscounted list price for the partner type is returned.
        If Me.PartnerType = ePartnerType.ePayabels Then
            Return _p_Products.ListPriceInHUF
        Else
            Return _p_Products.ListPriceOutHUF
        End If
    End Function
    ''' <summary>
    ''' Walks up the Parent chain from the given group until a parent is the row's group. It then
    ''' returns the HUF list price for the partner type less the discount. At the top of the chain it returns
    ''' the undiscounted outgoing list price. The group passed in must not be Nothing, because its
    ''' Parent is read first.
    ''' </summary>
    Function RecurziveProductsGroupsHUF(_p_Products As Products, ByVal _p_PricingProductsGroups As PricingProductsGroups, ByVal _p_ProductsGroups As ProductsGroups)
        If _p_ProductsGroups.Parent IsNot Nothing Then
            ' The parent is compared, not the group passed in, so the starting group itself is
            ' never the match.
            If _p_ProductsGroups.Parent Is _p_PricingProductsGroups.ProductsGroups Then
                If Me.PartnerType = ePartnerType.ePayabels Then
                    Return _p_Products.ListPriceInHUF - ((_p_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceInHUF)
                Else
                    Return _p_Products.ListPriceOutHUF - ((_p_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceOutHUF)
                End If
            Else
                ' Each call climbs one level. The chain ends at a group with no Parent, where the
                ' fallback below returns.
                Return RecurziveProductsGroupsHUF(_p_Products, _p_PricingProductsGroups, CType(_p_ProductsGroups.Parent, ProductsGroups))
            End If
        End If
        Return _p_Products.ListPriceOutHUF


    End Function
    ''' <summary>
    ''' Same walk as RecurziveProductsGroupsHUF, but priced from the foreign-currency list
    ''' price.
    ''' </summary>
    Function RecurziveProductsGroupsDEV(_p_Products As Products, ByVal _p_PricingProductsGroups As PricingProductsGroups, ByVal _p_ProductsGroups As ProductsGroups)
        If _p_ProductsGroups.Parent IsNot Nothing Then
            If _p_ProductsGroups.Parent Is _p_PricingProductsGroups.ProductsGroups Then
                If Me.PartnerType = ePartnerType.ePayabels Then
                    Return _p_Products.ListPriceInDEV - ((_p_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceInDEV)
                Else
                    Return _p_Products.ListPriceOutDEV - ((_p_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceOutDEV)
                End If
            Else
                Return RecurziveProductsGroupsDEV(_p_Products, _p_PricingProductsGroups, CType(_p_ProductsGroups.Parent, ProductsGroups))
            End If
        End If
        Return _p_Products.ListPriceOutDEV


    End Function
    ''' <summary>
    ''' Foreign-currency counterpart of GetCurrentPriceNettoHUF. It uses the same rule order and the
    ''' same first-hit return, but discounts start from the DEV list prices. Fixed and tier rows are
    ''' taken when their currency is anything other than HUF.
    ''' </summary>
    Function GetCurrentPriceNettoDEV(ByVal _p_Products As Products, ByVal _p_QTT As Double, Optional ByVal _p_CRM_Opportunities As CRM_Opportunities = Nothing) As Double
        Dim _lc_intX As Integer = 0
        If _p_CRM_Opportunities IsNot Nothing Then
            For Each _lc_PricingCRM As PricingCRM In PricingCRM
                If _p_CRM_Opportunities Is _lc_PricingCRM.CRM_Opportunities And _lc_PricingCRM.ProductsGroups Is Nothing Then
                    If Me.PartnerType = ePartnerType.ePayabels Then
                        Return _p_Products.ListPriceInDEV - ((_lc_PricingCRM.DiscountPercent / 100) * _p_Products.ListPriceInDEV)
                    Else
                        Return _p_Products.ListPriceOutDEV - ((_lc_PricingCRM.DiscountPercent / 100) * _p_Products.ListPriceOutDEV)
                    End If
                End If
                If _p_CRM_Opportunities Is _lc_PricingCRM.CRM_Opportunities And _p_Products.ProductGroups Is _lc_PricingCRM.ProductsGroups Then
                    If Me.PartnerType = ePartnerType.ePayabels Then
                        Return _p_Products.ListPriceInDEV - ((_lc_PricingCRM.DiscountPercent / 100) * _p_Products.ListPriceInDEV)
                    Else
                        Return _p_Products.ListPriceOutDEV - ((_lc_PricingCRM.DiscountPercent / 100) * _p_Products.ListPriceOutDEV)
                    End If
                End If
            Next
        End If
        For Each _lc_PricingFix As PricingFix In PricingFix
            If _lc_PricingFix.Products Is _p_Products Then
                ' Any non-HUF currency qualifies. The returned PriceNetto is in that row's
                ' currency, and when a product has fixed rows in several such currencies, the
                ' first stored one decides.
                If _lc_PricingFix.CurrencyName.ShortName <> "HUF" Then
                    Return _lc_PricingFix.PriceNetto
                End If
            End If
        Next
        For Each _lc_PricingFixStaged As PricingFixStaged In PricingFixStaged
            If _lc_PricingFixStaged.Products Is _p_Products Then
                ' Same inclusive bounds as the HUF tier check. The currency test below uses the
                ' opposite comparison.
                If _p_QTT >= _lc_PricingFixStaged.VolumeFrom And _p_QTT <= _lc_PricingFixStaged.VolumeTo Then

                    If _lc_PricingFixStaged.CurrencyName.ShortName <> "HUF" Then
                        Return _lc_PricingFixStaged.PriceNetto
                    End If
                Else
                    _lc_intX = _lc_intX + 1
                End If
                If _lc_intX >= PricingFixStaged.Count Then
                    Exit For
                End If
            End If
        Next


        ' Group discounts here read the DEV list prices, including the inherited case handled by
        ' RecurziveProductsGroupsDEV.
        For Each _lc_PricingProductsGroups As PricingProductsGroups In PricingProductsGroups

            If _lc_PricingProductsGroups.ProductsGroups Is Nothing Then


                If Me.PartnerType = ePartnerType.ePayabels Then
                    Return _p_Products.ListPriceInDEV - ((_lc_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceInDEV)
                Else
                    Return _p_Products.ListPriceOutDEV - ((_lc_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceOutDEV)
                End If
            End If


            If _lc_PricingProductsGroups.ProductsGroups Is _p_Products.ProductGroups Then

                If Me.PartnerType = ePartnerType.ePayabels Then
                    Return _p_Products.ListPriceInDEV - ((_lc_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceInDEV)
                Else
                    Return _p_Products.ListPriceOutDEV - ((_lc_PricingProductsGroups.DiscountPercent / 100) * _p_Products.ListPriceOutDEV)
                End If
            ElseIf HasParentProductsGroups(_p_Products.ProductGroups, _lc_PricingProductsGroups.ProductsGroups) Then
                Return RecurziveProductsGroupsDEV(_p_Products, _lc_PricingProductsGroups, _p_Products.ProductGroups)
            End If

        Next

        If Me.PartnerType = ePartnerType.ePayabels Then
            Return _p_Products.ListPriceInDEV
        Else
            Return _p_Products.ListPriceOutDEV
        End If
    End Function

    ''' <summary>
    ''' Reports whether _p_Target is a strict ancestor of _p_ProductsGroups by following Parent
    ''' links upward. The group itself does not count. It returns False for a Nothing start, or when
    ''' the root is reached without a match. Example: for C -&gt; B -&gt; A, target A is found on
    ''' the second step, and target C returns False.
    ''' </summary>
    Private Function HasParentProductsGroups(ByVal _p_ProductsGroups As ProductsGroups, ByVal _p_Target As ProductsGroups) As Boolean
        Dim _lc_Group As ProductsGroups = _p_ProductsGroups
        While _lc_Group IsNot Nothing AndAlso _lc_Group.Parent IsNot Nothing
            If _lc_Group.Parent Is _p_Target Then
                Return True
            End If
            ' Parent is converted to ProductsGroups before the next step, so each level must be a
            ' ProductsGroups for the walk to continue.
            _lc_Group = CType(_lc_Group.Parent, ProductsGroups)
        End While
        Return False
    End Function
End Class

''' <summary>
''' Persisted stock selection that links a StorageInRows entry with a quantity and a note. Its
''' MasterKey ties it to the finder that lists it.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class ProductSelectedFIFO
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Hidden from views by Browsable(False). The finder filters on this key, so a row appears only
    ''' under a finder with the same key.
    ''' </summary>
    Dim _MasterKey As Guid
    <Browsable(False)>
    Public Property MasterKey As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue(Of Guid)("MasterKey", _MasterKey, value)
        End Set
    End Property


    Dim _StorageInRows As StorageInRows
    Public Property StorageInRows As StorageInRows
        Get
            Return _StorageInRows
        End Get
        Set(ByVal value As StorageInRows)
            SetPropertyValue(Of StorageInRows)("StorageInRows", _StorageInRows, value)
        End Set
    End Property
    ''' <summary>
    ''' Quantity taken from the chosen StorageInRows entry. No range rule is attached.
    ''' </summary>
    Dim _QTT As Double
    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property


    Dim _Description As String
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
End Class
''' <summary>
''' Non-persistent helper, never saved, that offers the stock rows to choose from and the selections
''' made under its MasterKey.
''' </summary>
<DefaultClassOptions, NonPersistent, CreatableItem(False), NavigationItem(False)>
Public Class ProductFinderFIFO
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Not assigned anywhere in this class, so whoever creates the finder sets it.
    ''' ProductSelectedFIFO reads it on every access.
    ''' </summary>
    Dim _MasterKey As Guid
    <Browsable(False)>
    Public Property MasterKey As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue(Of Guid)("MasterKey", _MasterKey, value)
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh collection from the finder's session on every read rather than caching one.
    ''' </summary>
    Public ReadOnly Property StorageInRows As XPCollection(Of StorageInRows)
        Get
            Return New XPCollection(Of StorageInRows)(Session, CriteriaOperator.Parse(""))
        End Get
    End Property
    Public ReadOnly Property ProductSelectedFIFO As XPCollection(Of ProductSelectedFIFO)
        Get
            ' The key is passed as a positional parameter for the ? placeholder instead of being
            ' written into the criteria text. Because the collection is rebuilt on each read, a
            ' changed MasterKey takes effect on the next access.
            Return New XPCollection(Of ProductSelectedFIFO)(Session, CriteriaOperator.Parse("MasterKey=?", MasterKey))
        End Get
    End Property
End Class
