' Stores one real-estate lead's link to a property together with its sale and rent prices in HUF
' and in a second currency, and derives the HUF figures from one another as fields change. The net
' HUF sale price drives the rest: with a VAT set, its setter recomputes the gross price, splits
' the net price into land and building parts by the AreaPriceDivide percentage, and, for four
' property types, computes per-area prices. Setting VAT recomputes the gross sale and rent prices
' and reapplies the net price. Changing AreaPriceDivide redoes only the split. Every recalculation
' is skipped while XPO is loading or saving objects, so stored values come back unchanged from the
' database.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports System.ComponentModel
Imports System
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils


''' <summary>
''' The XAF attributes place the class in the RealEstateTransactions navigation group and keep it
''' out of the New menu. Its default caption is the linked lead.
''' </summary>
<NavigationItem("RealEstateTransactions")>
<DefaultClassOptions()>
<CreatableItem(False)>
<DefaultProperty("CRMEstate_Leads")>
Public Class CRMEstate_Leads_Immovables
    Inherits BaseObject

    ''' <summary>
    ''' XPO needs the session constructor; the object belongs to that session and is loaded and
    ''' saved through it.
    ''' </summary>
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' AfterConstruction runs only for new objects, not for ones loaded from storage. The default
    ''' land share is 30 percent. Because the net price is still 0 here, the split it triggers
    ''' stores 0 for both the land and building parts.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        AreaPriceDivide = 30
    End Sub

    Private _CRMEstate_Leads As CRMEstate_Leads
    ''' <summary>
    ''' This is the reference side of a one-to-many link. Setting it adds this row to the lead's
    ''' collection.
    ''' </summary>
    <Association("CRMEstate_Leads-CRMEstate_Leads_Immovables", GetType(CRMEstate_Leads))>
    Public Property [CRMEstate_Leads] As CRMEstate_Leads
        Get
            Return _CRMEstate_Leads
        End Get
        Set(value As CRMEstate_Leads)
            SetPropertyValue(Of CRMEstate_Leads)("CRMEstate_Leads", _CRMEstate_Leads, value)
        End Set
    End Property


    Private _Immovables As Immovables

    ''' <summary>
    ''' The runtime type of this object decides which area field divides the price. Setting it does
    ''' not recompute the per-area prices; they change the next time the net price or VAT is set.
    ''' </summary>
    Public Property [Immovables] As Immovables
        Get
            Return _Immovables
        End Get
        Set(value As Immovables)
            SetPropertyValue(Of Immovables)("Immovables", _Immovables, value)
        End Set
    End Property

    Private _VAT As VAT

    ''' <summary>
    ''' ImmediatePostData makes the view post a new VAT at once, so the recomputed prices appear
    ''' without leaving the editor.
    ''' </summary>
    <ImmediatePostData()>
    Public Property [VAT] As VAT
        Get
            Return _VAT
        End Get
        Set(value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
            ' The null check keeps value.KeyValue from failing when the VAT is cleared. Clearing
            ' it leaves every derived price as it was.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And value IsNot Nothing Then

                ' KeyValue is used as a fraction. With 0.25 and a net of 10,000,000, the gross is
                ' 12,500,000. Midpoint rounding away from zero turns 2.5 into 3.
                ListPriceBruttoHUF = Math.Round((1 + value.KeyValue) * ListPriceNettoHUF, 0, MidpointRounding.AwayFromZero)
                ' Only the gross rent is refreshed here. The rent per-area fields are not derived
                ' anywhere in this class.
                ListPriceBruttoHUFRent = Math.Round((1 + value.KeyValue) * ListPriceNettoHUFRent, 0, MidpointRounding.AwayFromZero)
                ' Reapplying the net price rebuilds the split and the per-area prices with this rate.
                Me.ListPriceNettoHUF = Me.ListPriceNettoHUF

            End If
        End Set
    End Property


    Private _AreaPriceDivide As Double

    ''' <summary>
    ''' This is the land share as a percentage of the net HUF price. The setter does not check VAT,
    ''' so the split works even before a VAT is chosen.
    ''' </summary>
    <ImmediatePostData()>
    Public Property [AreaPriceDivide] As Double
        Get
            Return _AreaPriceDivide
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaPriceDivide", _AreaPriceDivide, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' With a net of 10,000,000 and 30, the land part is 3,000,000 and the building
                ' part is 7,000,000.
                ParcelPriceNettoHUF = Math.Round(ListPriceNettoHUF * (value / 100), 0, MidpointRounding.AwayFromZero)
                ' The building part is the remainder, so the two parts add up to the net price.
                SuperstructurePriceNettoHUF = ListPriceNettoHUF - ParcelPriceNettoHUF
            End If
        End Set
    End Property

    'Kálcó rész////////////////////////////////////////////////////////

    Private _ParcelPriceNettoHUF As Double
    ''' <summary>
    ''' The land part is derived from the net price and AreaPriceDivide, but it can still be typed
    ''' over. Any later net price or share change overwrites it.
    ''' </summary>
    Public Property [ParcelPriceNettoHUF] As Double
        Get
            Return _ParcelPriceNettoHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ParcelPriceNettoHUF", _ParcelPriceNettoHUF, value)
        End Set
    End Property

    Private _SuperstructurePriceNettoHUF As Double
    Public Property [SuperstructurePriceNettoHUF] As Double
        Get
            Return _SuperstructurePriceNettoHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("SuperstructurePriceNettoHUF", _SuperstructurePriceNettoHUF, value)
        End Set
    End Property

    'Kálcó rész////////////////////////////////////////////////////////

    Private _ParcelPriceNettoDEV As Double
    ''' <summary>
    ''' The second-currency parts are stored as entered; no setter here derives them from the HUF
    ''' values.
    ''' </summary>
    Public Property [ParcelPriceNettoDEV] As Double
        Get
            Return _ParcelPriceNettoDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ParcelPriceNettoDEV", _ParcelPriceNettoDEV, value)
        End Set
    End Property

    Private _SuperstructurePriceNettoDEV As Double
    Public Property [SuperstructurePriceNettoDEV] As Double
        Get
            Return _SuperstructurePriceNettoDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("SuperstructurePriceNettoDEV", _SuperstructurePriceNettoDEV, value)
        End Set
    End Property

    '///////////////////////////////Listaár rész//////////////////////

    Private _ListPriceBruttoDEV As Double
    ''' <summary>
    ''' None of the second-currency list prices is converted from HUF in this class.
    ''' </summary>
    Public Property [ListPriceBruttoDEV] As Double
        Get
            Return _ListPriceBruttoDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ListPriceBruttoDEV", _ListPriceBruttoDEV, value)
        End Set
    End Property

    Private _ListPriceBruttoHUF As Double
    ''' <summary>
    ''' Three setters write this value: VAT, the net HUF price and the one that sets it directly.
    ''' The most recent write wins.
    ''' </summary>
    Public Property [ListPriceBruttoHUF] As Double
        Get
            Return _ListPriceBruttoHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ListPriceBruttoHUF", _ListPriceBruttoHUF, value)
        End Set
    End Property

    Private _ListPriceNettoDEV As Double
    Public Property [ListPriceNettoDEV] As Double
        Get
            Return _ListPriceNettoDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ListPriceNettoDEV", _ListPriceNettoDEV, value)
        End Set
    End Property

    Private _ListPriceNettoHUF As Double
    ''' <summary>
    ''' This is the main input for the sale price calculations; setting it refreshes the gross
    ''' price, the split and the per-area prices.
    ''' </summary>
    Public Property [ListPriceNettoHUF] As Double
        Get
            Return _ListPriceNettoHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ListPriceNettoHUF", _ListPriceNettoHUF, value)
            ' Without a VAT nothing below runs. Then the gross price, the land and building
            ' split and the per-square-metre prices stay stale until a VAT is chosen, whose
            ' setter reapplies the net price.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Me.VAT IsNot Nothing Then

                ListPriceBruttoHUF = Math.Round(value * (1 + Me.VAT.KeyValue), 0, MidpointRounding.AwayFromZero)

                ' The current AreaPriceDivide is used. Changing the share later redoes only the
                ' split, not the gross or per-area prices.
                ParcelPriceNettoHUF = Math.Round(value * (AreaPriceDivide / 100), 0, MidpointRounding.AwayFromZero)
                ' Rounding the difference is needed because the land part was rounded. A
                ' fractional net price would otherwise leave a fractional building part.
                SuperstructurePriceNettoHUF = Math.Round(value - ParcelPriceNettoHUF, 0, MidpointRounding.AwayFromZero)

                ' TypeOf on Nothing is False, so a lead row without a property skips every
                ' per-area branch. Apartments and Offices divide by the area for sale; Container
                ' and Garages divide by the net area.
                If TypeOf (Immovables) Is Apartments AndAlso DirectCast(Immovables, Apartments).AreaNettoForSale <> 0 Then

                    ' This is Double division, so an area of 0 is skipped; it would store
                    ' Infinity, or NaN when the price is also 0.
                    AreaListPriceNettoHUF = Math.Round(value / DirectCast(Immovables, Apartments).AreaNettoForSale, 0, MidpointRounding.AwayFromZero)
                    ' The gross per-area price comes from the rounded net per-area price, not from
                    ' the gross total. With a net of 10,000,000, an area of 80 and 0.25, the net
                    ' is 125,000 and the gross is 156,250.
                    AreaListPriceBruttoHUF = Math.Round(AreaListPriceNettoHUF * (1 + Me.VAT.KeyValue), 0, MidpointRounding.AwayFromZero)

                End If
                ' These branches use separate If blocks, not ElseIf. The checks stay independent,
                ' so only the branch matching the runtime type writes.
                If TypeOf (Immovables) Is Offices AndAlso DirectCast(Immovables, Offices).AreaNettoForSale <> 0 Then

                    AreaListPriceNettoHUF = Math.Round(value / DirectCast(Immovables, Offices).AreaNettoForSale, 0, MidpointRounding.AwayFromZero)
                    AreaListPriceBruttoHUF = Math.Round(AreaListPriceNettoHUF * (1 + Me.VAT.KeyValue), 0, MidpointRounding.AwayFromZero)

                End If

                ' Container and Garages divide by AreaNetto rather than AreaNettoForSale.
                If TypeOf (Immovables) Is Container AndAlso DirectCast(Immovables, Container).AreaNetto <> 0 Then

                    AreaListPriceNettoHUF = Math.Round(value / DirectCast(Immovables, Container).AreaNetto, 0, MidpointRounding.AwayFromZero)
                    AreaListPriceBruttoHUF = Math.Round(AreaListPriceNettoHUF * (1 + Me.VAT.KeyValue), 0, MidpointRounding.AwayFromZero)

                End If

                ' If the type matches none of the four branches, the per-area prices keep their
                ' earlier values.
                If TypeOf (Immovables) Is Garages AndAlso DirectCast(Immovables, Garages).AreaNetto <> 0 Then

                    AreaListPriceNettoHUF = Math.Round(value / DirectCast(Immovables, Garages).AreaNetto, 0, MidpointRounding.AwayFromZero)
                    AreaListPriceBruttoHUF = Math.Round(AreaListPriceNettoHUF * (1 + Me.VAT.KeyValue), 0, MidpointRounding.AwayFromZero)

                End If

            End If
        End Set
    End Property

    '///////////////////////////////Bérlés rész//////////////////////

    Private _ListPriceBruttoDEVRent As Double
    ''' <summary>
    ''' For rent, only the gross HUF value is derived, from the net HUF rent. The second-currency
    ''' rent fields are stored as entered.
    ''' </summary>
    Public Property [ListPriceBruttoDEVRent] As Double
        Get
            Return _ListPriceBruttoDEVRent
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ListPriceBruttoDEVRent", _ListPriceBruttoDEVRent, value)
        End Set
    End Property

    Private _ListPriceBruttoHUFRent As Double
    Public Property [ListPriceBruttoHUFRent] As Double
        Get
            Return _ListPriceBruttoHUFRent
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ListPriceBruttoHUFRent", _ListPriceBruttoHUFRent, value)
        End Set
    End Property

    Private _ListPriceNettoDEVRent As Double
    Public Property [ListPriceNettoDEVRent] As Double
        Get
            Return _ListPriceNettoDEVRent
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ListPriceNettoDEVRent", _ListPriceNettoDEVRent, value)
        End Set
    End Property

    Private _ListPriceNettoHUFRent As Double
    Public Property [ListPriceNettoHUFRent] As Double
        Get
            Return _ListPriceNettoHUFRent
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ListPriceNettoHUFRent", _ListPriceNettoHUFRent, value)
            ' The rent gross needs a VAT as well. Without one it stays stale until the VAT setter
            ' recalculates it.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Me.VAT IsNot Nothing Then
                ' With a net rent of 200,000 and 0.25, the gross rent is 250,000.
                ListPriceBruttoHUFRent = Math.Round(value * (1 + Me.VAT.KeyValue), 0, MidpointRounding.AwayFromZero)
            End If
        End Set
    End Property

    '///////////////////////////////Listaár rész//////////////////////

    Private _AreaListPriceBruttoDEV As Double
    ''' <summary>
    ''' The second-currency per-area sale prices are stored as entered, like the other
    ''' second-currency fields.
    ''' </summary>
    Public Property [AreaListPriceBruttoDEV] As Double
        Get
            Return _AreaListPriceBruttoDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaListPriceBruttoDEV", _AreaListPriceBruttoDEV, value)
        End Set
    End Property

    Private _AreaListPriceBruttoHUF As Double
    Public Property [AreaListPriceBruttoHUF] As Double
        Get
            Return _AreaListPriceBruttoHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaListPriceBruttoHUF", _AreaListPriceBruttoHUF, value)
        End Set
    End Property

    Private _AreaListPriceNettoDEV As Double
    Public Property [AreaListPriceNettoDEV] As Double
        Get
            Return _AreaListPriceNettoDEV
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaListPriceNettoDEV", _AreaListPriceNettoDEV, value)
        End Set
    End Property

    Private _AreaListPriceNettoHUF As Double
    ''' <summary>
    ''' Only the net HUF price setter writes this, and only when the matching area is non-zero.
    ''' </summary>
    Public Property [AreaListPriceNettoHUF] As Double
        Get
            Return _AreaListPriceNettoHUF
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaListPriceNettoHUF", _AreaListPriceNettoHUF, value)
        End Set
    End Property


    '///////////////////////////////Bérleti díj rész//////////////////////
    '///////////////////////////////Listaár rész//////////////////////

    Private _AreaListPriceBruttoDEVRent As Double
    ''' <summary>
    ''' None of these per-area rent prices is computed in this class; they keep whatever value is
    ''' set directly.
    ''' </summary>
    Public Property [AreaListPriceBruttoDEVRent] As Double
        Get
            Return _AreaListPriceBruttoDEVRent
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaListPriceBruttoDEVRent", _AreaListPriceBruttoDEVRent, value)
        End Set
    End Property

    Private _AreaListPriceBruttoHUFRent As Double
    Public Property [AreaListPriceBruttoHUFRent] As Double
        Get
            Return _AreaListPriceBruttoHUFRent
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaListPriceBruttoHUFRent", _AreaListPriceBruttoHUFRent, value)
        End Set
    End Property

    Private _AreaListPriceNettoDEVRent As Double
    Public Property [AreaListPriceNettoDEVRent] As Double
        Get
            Return _AreaListPriceNettoDEVRent
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaListPriceNettoDEVRent", _AreaListPriceNettoDEVRent, value)
        End Set
    End Property

    Private _AreaListPriceNettoHUFRent As Double
    Public Property [AreaListPriceNettoHUFRent] As Double
        Get
            Return _AreaListPriceNettoHUFRent
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("AreaListPriceNettoHUFRent", _AreaListPriceNettoHUFRent, value)
        End Set
    End Property

    'New 2016.06.07
    <Association("CRMEstate_Leads_Immovables-CRMEstate_Leads_Immovables_Reservation", GetType(CRMEstate_Leads_Immovables_Reservation))>
    <VisibleInListView(False)>
    Public ReadOnly Property [CRMEstate_Leads_Immovables_Reservation] As XPCollection(Of CRMEstate_Leads_Immovables_Reservation)
        Get
            ' This is the many side of the reservation association. GetCollection returns the XPO
            ' collection tied to this object, so added reservations point back to this row.
            Return GetCollection(Of CRMEstate_Leads_Immovables_Reservation)("CRMEstate_Leads_Immovables_Reservation")

        End Get
    End Property


End Class
