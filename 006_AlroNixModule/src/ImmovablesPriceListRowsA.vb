' Persistent price-list row that ties an Apartments object to an ImmovablesPriceListHeader and
' holds eight list-price totals, in DEV and HUF and for sale and rent, plus eight per-area prices.
' Choosing an apartment copies its prices in. Each of the four brutto setters then derives its
' netto by dividing by 1.25 and, when AreaNettoForSale is not 0, also derives its two per-area
' prices. DEV results keep two decimals and HUF results none, and both round midpoints away from
' zero. Every derivation is skipped while the Session is loading or saving objects, so stored
' values are read back and written unchanged.
Option Strict On
Option Explicit On
Option Infer Off
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports System.Drawing
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation
Imports Newtonsoft.Json
Imports System
Imports DevExpress.Persistent.Base.General


''' <summary>
''' With NavigationItem(False) and CreatableItem(False), rows have no navigation entry and no New
''' action of their own; they are added through the header's ImmovablesPriceListRowsA collection.
''' </summary>
<DefaultClassOptions()> _
    <NavigationItem(False)> _
    <CreatableItem(False)> _
    Public Class ImmovablesPriceListRowsA
        Inherits BaseObject

        Public Sub New(ByVal session As Session)
            MyBase.New(session)
            ' This constructor is used when an object is loaded from a persistent storage.
            ' Do not place any code here or place it only when the IsLoading property is false:
            ' If Not IsLoading Then
            ' End If
        End Sub
        Public Overrides Sub AfterConstruction()
            MyBase.AfterConstruction()
            ' Place here your initialization code.
        End Sub
        Private _Apartments As Apartments
        ''' <summary>
        ''' Assigning Nothing only clears the link; the prices copied from an earlier apartment stay
        ''' as they were.
        ''' </summary>
        Public Property Apartments() As Apartments
            Get
                Return _Apartments
            End Get
            Set(ByVal value As Apartments)
                SetPropertyValue(Of Apartments)("Apartments", _Apartments, value)
                ' The order of the assignments decides the final values. The area fields are
                ' copied first, but each brutto assignment below runs its setter, which overwrites
                ' the matching netto total and, when AreaNettoForSale is not 0, the area brutto
                ' and netto again. The four netto totals are copied last and so replace the
                ' derived ones. For example, PriceBruttoDEV 125000 with PriceNettoDEV 99000 ends
                ' with ListPriceNettoDEV 99000, not the derived 100000.
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Not value Is Nothing Then
                    ' Six of the eight area fields are copied from the apartment.
                    ' AreaListPriceBruttoDEV and AreaListPriceBruttoHUF get values only from the
                    ' brutto setters, and they keep their old values when the area is 0.
                    AreaListPriceBruttoDEVRent = value.PriceAreaBruttoDEVRent
                    AreaListPriceBruttoHUFRent = value.PriceAreaBruttoHUFRent
                    AreaListPriceNettoDEV = value.AreaPriceNettoDEV
                    AreaListPriceNettoDEVRent = value.PriceAreaNettoDEVRent
                    AreaListPriceNettoHUF = value.AreaPriceNettoHUF
                    AreaListPriceNettoHUFRent = value.PriceAreaNettoHUFRent

                    ListPriceBruttoDEV = value.PriceBruttoDEV
                    ListPriceBruttoDEVRent = value.PriceBruttoDEVRent
                    ListPriceBruttoHUF = value.PriceBruttoHUF
                    ListPriceBruttoHUFRent = value.PriceBruttoHUFRent
                    ListPriceNettoDEV = value.PriceNettoDEV
                    ListPriceNettoDEVRent = value.PriceNettoDEVRent
                    ListPriceNettoHUF = value.PriceNettoHUF
                    ListPriceNettoHUFRent = value.PriceNettoHUFRent
                End If
            End Set
        End Property
        Private _ImmovablesPriceListHeader As ImmovablesPriceListHeader
        ''' <summary>
        ''' This name must equal the one on the header's ImmovablesPriceListRowsA collection;
        ''' setting this property adds the row to that header's collection and removes it from the
        ''' previous header's.
        ''' </summary>
        <Association("ImmovablesPriceListHeader-ImmovablesPriceListRowsA")> _
        Public Property ImmovablesPriceListHeader() As ImmovablesPriceListHeader
            Get
                Return _ImmovablesPriceListHeader
            End Get
            Set(ByVal value As ImmovablesPriceListHeader)
                SetPropertyValue(Of ImmovablesPriceListHeader)("ImmovablesPriceListHeader", _ImmovablesPriceListHeader, value)
            End Set
        End Property

        Private _RowType As ImmovablesPriceListRowsType

        Private _ListPriceBruttoDEV As Double
        ''' <summary>
        ''' Setting a brutto total always re-derives the values below, even when the new value
        ''' equals the old one, and so overwrites any netto or area price entered by hand.
        ''' </summary>
        Public Property ListPriceBruttoDEV() As Double
            Get
                Return _ListPriceBruttoDEV
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("ListPriceBruttoDEV", _ListPriceBruttoDEV, value)
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    ' DEV keeps two decimals; 1000.01 / 1.25 = 800.008 is stored as 800.01. The
                    ' property read here already holds the new value, because SetPropertyValue has
                    ' just stored it.
                    ListPriceNettoDEV = Math.Round(ListPriceBruttoDEV / 1.25, 2, MidpointRounding.AwayFromZero)
                    ' The area prices are derived only when Apartments is set and its area is not
                    ' 0; otherwise they keep their values. For example, 125000 / 62.5 = 2000.
                    If Not Apartments Is Nothing AndAlso Apartments.AreaNettoForSale <> 0 Then
                        AreaListPriceBruttoDEV = Math.Round(value / Apartments.AreaNettoForSale, 2, MidpointRounding.AwayFromZero)
                        ' The area netto is taken from the already rounded area brutto, not from
                        ' the raw quotient, so it can differ by a cent from dividing the netto
                        ' total by the area.
                        AreaListPriceNettoDEV = Math.Round(AreaListPriceBruttoDEV / 1.25, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
            End Set
        End Property


        Private _ListPriceBruttoHUF As Double
        Public Property ListPriceBruttoHUF() As Double
            Get
                Return _ListPriceBruttoHUF
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("ListPriceBruttoHUF", _ListPriceBruttoHUF, value)
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    ' HUF netto is rounded to whole units; for example 1250.625 / 1.25 = 1000.5
                    ' becomes 1001, since midpoints go away from zero rather than to the even
                    ' 1000.
                    ListPriceNettoHUF = Math.Round(ListPriceBruttoHUF / 1.25, 0, MidpointRounding.AwayFromZero)

                    ' This has the same Apartments and zero-area check as the DEV
                    ' sale price. For example, 10000000 / 50 = 200000, and the netto below is
                    ' 160000.
                    If Not Apartments Is Nothing AndAlso Apartments.AreaNettoForSale <> 0 Then
                        AreaListPriceBruttoHUF = Math.Round(value / Apartments.AreaNettoForSale, 0, MidpointRounding.AwayFromZero)
                        AreaListPriceNettoHUF = Math.Round(AreaListPriceBruttoHUF / 1.25, 0, MidpointRounding.AwayFromZero)
                    End If
                End If
            End Set
        End Property

        Private _ListPriceNettoDEV As Double
        ''' <summary>
        ''' Netto totals have no setter logic, so editing one by hand changes neither its brutto nor
        ''' the area prices, and the next brutto change replaces it.
        ''' </summary>
        Public Property ListPriceNettoDEV() As Double
            Get
                Return _ListPriceNettoDEV
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("ListPriceNettoDEV", _ListPriceNettoDEV, value)
            End Set
        End Property

        Private _ListPriceNettoHUF As Double
        Public Property ListPriceNettoHUF() As Double
            Get
                Return _ListPriceNettoHUF
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("ListPriceNettoHUF", _ListPriceNettoHUF, value)
            End Set
        End Property

        Private _ListPriceBruttoDEVRent As Double
        Public Property ListPriceBruttoDEVRent() As Double
            Get
                Return _ListPriceBruttoDEVRent
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("ListPriceBruttoDEVRent", _ListPriceBruttoDEVRent, value)
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    ' Rent netto uses the same 1.25 divisor and two-decimal rounding as the DEV
                    ' sale price; a brutto of 2500 gives 2000.00.
                    ListPriceNettoDEVRent = Math.Round(ListPriceBruttoDEVRent / 1.25, 2, MidpointRounding.AwayFromZero)
                    ' The rent per-area price also divides by AreaNettoForSale, the same area as
                    ' the sale prices, and only when Apartments is set and that area is not 0.
                    If Not Apartments Is Nothing AndAlso Apartments.AreaNettoForSale <> 0 Then
                        AreaListPriceBruttoDEVRent = Math.Round(value / Apartments.AreaNettoForSale, 2, MidpointRounding.AwayFromZero)
                        AreaListPriceNettoDEVRent = Math.Round(AreaListPriceBruttoDEVRent / 1.25, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
            End Set
        End Property

        Private _ListPriceBruttoHUFRent As Double
        Public Property ListPriceBruttoHUFRent() As Double
            Get
                Return _ListPriceBruttoHUFRent
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("ListPriceBruttoHUFRent", _ListPriceBruttoHUFRent, value)
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    ListPriceNettoHUFRent = Math.Round(ListPriceBruttoHUFRent / 1.25, 0, MidpointRounding.AwayFromZero)
                    ' For example, 400000 over an AreaNettoForSale of 80 gives an area brutto of
                    ' 5000 and an area netto of 4000; otherwise the previous rent area values
                    ' stay.
                    If Not Apartments Is Nothing AndAlso Apartments.AreaNettoForSale <> 0 Then
                        AreaListPriceBruttoHUFRent = Math.Round(value / Apartments.AreaNettoForSale, 0, MidpointRounding.AwayFromZero)
                        AreaListPriceNettoHUFRent = Math.Round(AreaListPriceBruttoHUFRent / 1.25, 0, MidpointRounding.AwayFromZero)
                    End If
                End If
            End Set
        End Property

        Private _ListPriceNettoDEVRent As Double
        Public Property ListPriceNettoDEVRent() As Double
            Get
                Return _ListPriceNettoDEVRent
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("ListPriceNettoDEVRent", _ListPriceNettoDEVRent, value)
            End Set
        End Property


        Private _ListPriceNettoHUFRent As Double
        Public Property ListPriceNettoHUFRent() As Double
            Get
                Return _ListPriceNettoHUFRent
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("ListPriceNettoHUFRent", _ListPriceNettoHUFRent, value)
            End Set
        End Property

        Private _AreaListPriceBruttoDEV As Double
        ''' <summary>
        ''' Area prices are written by the Apartments setter and the brutto setters; a value typed
        ''' in here is replaced on the next brutto change whenever Apartments is set and its area is
        ''' not 0.
        ''' </summary>
        Public Property AreaListPriceBruttoDEV() As Double
            Get
                Return _AreaListPriceBruttoDEV
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("AreaListPriceBruttoDEV", _AreaListPriceBruttoDEV, value)
            End Set
        End Property

        Private _AreaListPriceBruttoHUF As Double
        Public Property AreaListPriceBruttoHUF() As Double
            Get
                Return _AreaListPriceBruttoHUF
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("AreaListPriceBruttoHUF", _AreaListPriceBruttoHUF, value)
            End Set
        End Property

        Private _AreaListPriceNettoDEV As Double
        Public Property AreaListPriceNettoDEV() As Double
            Get
                Return _AreaListPriceNettoDEV
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("AreaListPriceNettoDEV", _AreaListPriceNettoDEV, value)
            End Set
        End Property

        Private _AreaListPriceNettoHUF As Double
        Public Property AreaListPriceNettoHUF() As Double
            Get
                Return _AreaListPriceNettoHUF
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("AreaListPriceNettoHUF", _AreaListPriceNettoHUF, value)
            End Set
        End Property

        Private _AreaListPriceBruttoDEVRent As Double
        Public Property AreaListPriceBruttoDEVRent() As Double
            Get
                Return _AreaListPriceBruttoDEVRent
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("AreaListPriceBruttoDEVRent", _AreaListPriceBruttoDEVRent, value)
            End Set
        End Property

        Private _AreaListPriceBruttoHUFRent As Double
        Public Property AreaListPriceBruttoHUFRent() As Double
            Get
                Return _AreaListPriceBruttoHUFRent
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("AreaListPriceBruttoHUFRent", _AreaListPriceBruttoHUFRent, value)
            End Set
        End Property

        Private _AreaListPriceNettoDEVRent As Double
        Public Property AreaListPriceNettoDEVRent() As Double
            Get
                Return _AreaListPriceNettoDEVRent
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("AreaListPriceNettoDEVRent", _AreaListPriceNettoDEVRent, value)
            End Set
        End Property

        Private _AreaListPriceNettoHUFRent As Double
        Public Property AreaListPriceNettoHUFRent() As Double
            Get
                Return _AreaListPriceNettoHUFRent
            End Get
            Set(ByVal value As Double)
                SetPropertyValue(Of Double)("AreaListPriceNettoHUFRent", _AreaListPriceNettoHUFRent, value)
            End Set
        End Property

        Private _NoteRow As String
        ''' <summary>
        ''' Size(255) maps NoteRow to a 255-character column, wider than XPO's default string length
        ''' of 100 that the other row kinds use.
        ''' </summary>
        <Size(255)> _
        Public Property NoteRow() As String
            Get
                Return _NoteRow
            End Get
            Set(ByVal value As String)
                SetPropertyValue(Of String)("NoteRow", _NoteRow, value)
            End Set
        End Property
    End Class
