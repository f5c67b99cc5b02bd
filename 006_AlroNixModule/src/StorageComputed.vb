' Keeps a stored stock summary for one storage and product pair: free and reserved quantities,
' minimum and maximum levels, remainders, and prices in HUF. Every save runs OnSaving. It first
' reloads the average price from the newest StorageDateClearingPrice for the product and refreshes
' the free-stock value at that price. It then derives the minimum output price from the new
' average through the linked PricingMinimum, so the two recalculations must stay in that order.
' Two read-only properties query the storage-in rows and the move events that match this record's
' Storage and Products.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering


''' <summary>
''' Records are captioned by their product and listed under the StorageStocks navigation group.
''' </summary>
<DefaultClassOptions(), DefaultProperty("Products"), NavigationItem("StorageStocks")>
Public Class StorageComputed
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Protected Overrides Sub OnSaved()
        MyBase.OnSaved()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The minimum price reads AveragePriceInHUF, so the average has to be refreshed first;
        ' reversing these calls would build the minimum from the value left by the previous save.
        RecalculateAveragePrice()
        RecalculateMinimumPrice()
    End Sub
    Private _Storage As Storage
    Public Property [Storage]() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("Storage", _Storage, value)
        End Set
    End Property
    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    Private _QTTFree As Double = 0.0
    Public Property QTTFree() As Double  'mnozstvo volne skladem (n·skupne hodnoty)
        Get
            Return _QTTFree
        End Get
        Set(ByVal value As Double)
            ' Only the free quantity is rounded on assignment, to 4 decimals with midpoints away
            ' from zero, so 1.23456 is stored as 1.2346; the reserved quantities are stored as
            ' given.
            SetPropertyValue("QTTFree", _QTTFree, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _QTTReserved As Double = 0.0
    Public Property QTTReserved() As Double  'mnozstvo rezervovane skladem (n·skupne hodnoty)
        Get
            Return _QTTReserved
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTTReserved", _QTTReserved, value)
        End Set
    End Property

    Private _QTTReservedIn As Double = 0.0
    Public Property QTTReservedIn() As Double  'mnozstvo rezervovane skladem na prijem (n·skupne hodnoty)
        Get
            Return _QTTReservedIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTTReservedIn", _QTTReservedIn, value)
        End Set
    End Property

    Private _QTTReservedOut As Double = 0.0
    Public Property QTTReservedOut() As Double  'mnozstvo rezervovane skladem k vydaju (n·skupne hodnoty)
        Get
            Return _QTTReservedOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTTReservedOut", _QTTReservedOut, value)
        End Set
    End Property

    Private _QTT_Minimum As Double
    Public Property [QTT_Minimum]() As Double   'Minimalni mnozstvo skladem
        Get
            Return _QTT_Minimum
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Minimum", _QTT_Minimum, value)
        End Set
    End Property

    Private _QTT_Maximum As Double
    Public Property [QTT_Maximum]() As Double 'Maximalni mnozstvo skladem
        Get
            Return _QTT_Maximum
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Maximum", _QTT_Maximum, value)
        End Set
    End Property

    Private _QTT_Remainder_In As Double
    Public Property [QTT_Remainder_In]() As Double 'Zbytek mnozstvo pred naskladnenim
        Get
            Return _QTT_Remainder_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Remainder_In", _QTT_Remainder_In, value)
        End Set
    End Property

    Private _QTT_Remainder_To As Double
    Public Property QTT_Remainder_To() As Double 'Zbytek mnozstvo pro naskladneni
        Get
            Return _QTT_Remainder_To
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Remainder_To", _QTT_Remainder_To, value)
        End Set
    End Property
    Private _QTT_FIFO As Double
    Public Property QTT_FIFO() As Double
        Get
            Return _QTT_FIFO
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_FIFO", _QTT_FIFO, value)
        End Set
    End Property

    Private _AveragePriceInHUF As Double
    Public Property AveragePriceInHUF() As Double ' Prumerna cena v HUF
        Get
            Return _AveragePriceInHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AveragePriceInHUF", _AveragePriceInHUF, value)
        End Set
    End Property

    Private _MimumumPriceOutHUF As Double
    Public Property MimumumPriceOutHUF() As Double ' Minimalni cena k vydani  v HUF
        Get
            Return _MimumumPriceOutHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("MimumumPriceOutHUF", _MimumumPriceOutHUF, value)
        End Set
    End Property
    Private _PricingMinimum As PricingMinimum
    Public Property [PricingMinimum]() As PricingMinimum
        Get
            Return _PricingMinimum
        End Get
        Set(ByVal value As PricingMinimum)
            SetPropertyValue("PricingMinimum", _PricingMinimum, value)
        End Set
    End Property

    Private _MinimumPriceIsChecked As Boolean = False
    Public Property [MinimumPriceIsChecked]() As Boolean 'Udava zda je cena prekontrolovana nebo ne. Pro CloseYear, nastavit vsem na False
        Get
            Return _MinimumPriceIsChecked
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("MinimumPriceIsChecked", _MinimumPriceIsChecked, value)
        End Set
    End Property
    ''' <summary>
    ''' Value of the free stock at the average price. It is written only by RecalculateAveragePrice,
    ''' so it reflects QTTFree as it stood at the last save.
    ''' </summary>
    Private _SumAveragePriceInHUFFree As Double
    Public Property SumAveragePriceInHUFFree() As Double 'Celkova zaklad z prumerne ceny
        Get
            Return _SumAveragePriceInHUFFree
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceInHUFFree", _SumAveragePriceInHUFFree, value)
        End Set
    End Property

    Private _SumFIFOPriceInHUFFree As Double
    Public Property SumFIFOPriceInHUFFree() As Double 'Celkova zaklad z fifo
        Get
            Return _SumFIFOPriceInHUFFree
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumFIFOPriceInHUFFree", _SumFIFOPriceInHUFFree, value)
        End Set
    End Property

    ''' <summary>
    ''' Builds a new collection on each read from the in-rows whose header belongs to this Storage
    ''' and whose product is this Products.
    ''' </summary>
    <VisibleInListView(False), VisibleInLookupListView(False)>
    Public ReadOnly Property StorageInRows As XPCollection(Of StorageInRows)
        Get
            Return New XPCollection(Of StorageInRows)(Session, CriteriaOperator.Parse("StorageInHeader.Storage=? and Products=?", Storage, Products))
        End Get
    End Property
    ''' <summary>
    ''' Keeps only move events whose in-row and that row's header are not soft-deleted (GCRecord is
    ''' null) and whose in-row carries this Storage and Products; events linked only to an out-row
    ''' do not match.
    ''' </summary>
    <VisibleInListView(False), VisibleInLookupListView(False)>
    Public ReadOnly Property StorageMoveEvents As XPCollection(Of StorageMoveEvents)
        Get
            Return New XPCollection(Of StorageMoveEvents)(Session, CriteriaOperator.Parse("IsNull(StorageInRows.GCRecord)=True and IsNull(StorageInRows.StorageInHeader.GCRecord)=True and StorageInRows.Storage=? and StorageInRows.Products=?", Storage, Products))
        End Get
    End Property

    ''' <summary>
    ''' Takes AveragePriceHUF_After from the newest clearing-price record and multiplies it by
    ''' QTTFree; for example, QTTFree 12.5 with a latest price of 200 gives 2500. With no record,
    ''' both values end at 0. Without Storage or Products it returns at once and leaves the previous
    ''' figures untouched.
    ''' </summary>
    Sub RecalculateAveragePrice()
        If Storage Is Nothing = True Then Exit Sub
        If Products Is Nothing = True Then Exit Sub

        ' The filter is on Products only, so every storage holding the product reads the same
        ' clearing price.
        Dim obj As XPCollection(Of StorageDateClearingPrice) = New XPCollection(Of StorageDateClearingPrice)(Session, CriteriaOperator.Parse("Products=?", Products))
        Me.AveragePriceInHUF = 0
        ' Descending DateExecution puts the newest record first; the sort is added before the loop
        ' first enumerates the collection.
        obj.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Descending))
        For Each rec As StorageDateClearingPrice In obj
            ' Writes the backing field rather than the property and leaves after the first record,
            ' so only the newest price counts.
            Me._AveragePriceInHUF = rec.AveragePriceHUF_After
            Exit For
        Next
        Me.SumAveragePriceInHUFFree = Me.QTTFree * Me.AveragePriceInHUF

    End Sub
    ''' <summary>
    ''' Sets the minimum output price to the average price raised by PricingMinimum.PricePercent,
    ''' rounded to whole HUF with midpoints away from zero. For example, an average of 1234 at 15
    ''' percent gives 1234 × 1.15 = 1419.1, stored as 1419.
    ''' </summary>
    Sub RecalculateMinimumPrice()
        If Me.PricingMinimum Is Nothing = False Then
            Me.MimumumPriceOutHUF = Math.Round(Me.AveragePriceInHUF * (1 + Me.PricingMinimum.PricePercent / 100), 0, MidpointRounding.AwayFromZero)
        Else
            Me.MimumumPriceOutHUF = 0 '0 hodnota u hlavicky znacuje, ze cena neni validni
            ' Without a pricing rule the price also counts as unchecked.
            Me.MinimumPriceIsChecked = False
        End If
    End Sub
    Sub RecalculateSumFIFOPriceInHUFFree()

    End Sub


End Class
