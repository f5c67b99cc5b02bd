' Defines a stored price-list row that links one Offices object to an ImmovablesPriceListHeader.
' It keeps sale and rent list prices in two currencies, each as gross, net, per-area gross and
' per-area net. The gross setters drive the rest: each derives the matching net price as gross /
' 1.25 and, when the linked office has a nonzero AreaNettoForSale, the per-area prices too.
' Setting Offices copies the office's prices into the row and so runs those gross setters. All
' derivation is skipped while the session loads or saves objects, so stored values come back
' unchanged.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Rows are kept out of navigation and out of the New menu; the generate action in
''' ImmovablesPriceListVC creates them.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class ImmovablesPriceListRowsO
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Private _Offices As Offices
    Public Property Offices() As Offices
        Get
            Return _Offices
        End Get
        Set(ByVal value As Offices)
            ' The field is stored first, so the gross setters called below already see the new
            ' office and can divide by its AreaNettoForSale.
            SetPropertyValue(Of Offices)("Offices", _Offices, value)
            ' Without this guard, XPO filling the property on load would copy the office's current
            ' prices over the stored ones.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Clearing the office leaves every previously copied price in place.
                If Not value Is Nothing Then
                    ' Order matters. The gross setters further down recompute the net and per-area
                    ' fields. So the per-area values copied here are replaced by values derived
                    ' from the office's AreaNettoForSale when it is not zero. The net list prices are copied after the
                    ' gross ones, so the office's own net prices are what remain.
                    Me.AreaListPriceBruttoDEVRent = value.PriceAreaBruttoDEVRent
                    Me.AreaListPriceBruttoHUFRent = value.PriceAreaBruttoHUFRent
                    Me.AreaListPriceNettoDEV = value.AreaPriceNettoDEV
                    Me.AreaListPriceNettoDEVRent = value.PriceAreaNettoDEVRent
                    Me.AreaListPriceNettoHUF = value.AreaPriceNettoHUF
                    Me.AreaListPriceNettoHUFRent = value.PriceAreaNettoHUFRent
                    ' Each gross assignment from here on runs its setter, which overwrites the
                    ' matching net and, when the area is nonzero, the per-area fields set above.
                    Me.ListPriceBruttoDEV = value.PriceBruttoDEV
                    Me.ListPriceBruttoDEVRent = value.PriceBruttoDEVRent
                    Me.ListPriceBruttoHUF = value.PriceBruttoHUF
                    Me.ListPriceBruttoHUFRent = value.PriceBruttoHUFRent
                    Me.ListPriceNettoDEV = value.PriceNettoDEV
                    Me.ListPriceNettoDEVRent = value.PriceNettoDEVRent
                    Me.ListPriceNettoHUF = value.PriceNettoHUF
                    Me.ListPriceNettoHUFRent = value.PriceNettoHUFRent
                End If
            End If
        End Set
    End Property

    Private _ImmovablesPriceListHeader As ImmovablesPriceListHeader

    ''' <summary>
    ''' The generate action sets this reference to attach each new row to its header; the
    ''' association name must match the header's collection side.
    ''' </summary>
    <Association("ImmovablesPriceListHeader-ImmovablesPriceListRowsO", GetType(ImmovablesPriceListHeader))>
    Public Property ImmovablesPriceListHeader() As ImmovablesPriceListHeader
        Get
            Return _ImmovablesPriceListHeader
        End Get
        Set(ByVal value As ImmovablesPriceListHeader)
            SetPropertyValue(Of ImmovablesPriceListHeader)("ImmovablesPriceListHeader", _ImmovablesPriceListHeader, value)
        End Set
    End Property

    Private _RowType As ImmovablesPriceListRowsType

    'ListPriceBrutto
    Private _ListPriceBruttoDEV As Double
    ''' <summary>
    ''' Gross DEV sale price; the DEV sale net, per-area gross and per-area net prices are derived
    ''' from it.
    ''' </summary>
    Public Property ListPriceBruttoDEV() As Double
        Get
            Return _ListPriceBruttoDEV
        End Get
        Set(ByVal value As Double)
            ' Stored before the derivation, so reading ListPriceBruttoDEV on the next line already
            ' returns the new value.
            SetPropertyValue("ListPriceBruttoDEV", _ListPriceBruttoDEV, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Net is gross / 1.25, rounded half away from zero to two decimals: 1,000 gives
                ' 800.00, and 100.03 gives 80.024, stored as 80.02.
                Me.ListPriceNettoDEV = System.Math.Round(Me.ListPriceBruttoDEV / 1.25, 2, MidpointRounding.AwayFromZero)
                ' Per-area prices are derived only when Offices is set and its AreaNettoForSale is
                ' not zero; otherwise they keep their values. Example: 50,000,000 / 80 m² = 625,000 per m².
                If Not Me.Offices Is Nothing AndAlso Me.Offices.AreaNettoForSale <> 0 Then
                    ' The per-area net is derived from the rounded per-area gross, not from the
                    ' total net, so it can differ in the last digit from ListPriceNettoDEV divided
                    ' by the area.
                    Me.AreaListPriceBruttoDEV = System.Math.Round(value / Me.Offices.AreaNettoForSale, 2, MidpointRounding.AwayFromZero)
                    Me.AreaListPriceNettoDEV = System.Math.Round(Me.AreaListPriceBruttoDEV / 1.25, 2, MidpointRounding.AwayFromZero)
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
            SetPropertyValue("ListPriceBruttoHUF", _ListPriceBruttoHUF, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' HUF rounds to whole units: 1,000,001 / 1.25 = 800,000.8, stored as 800,001.
                Me.ListPriceNettoHUF = System.Math.Round(Me.ListPriceBruttoHUF / 1.25, 0, MidpointRounding.AwayFromZero)
                If Not Me.Offices Is Nothing AndAlso Me.Offices.AreaNettoForSale <> 0 Then
                    ' Same area rule as the DEV setter but with zero decimals: 50,000,001 / 80 =
                    ' 625,000.0125 gives 625,000, and the per-area net is then 625,000 / 1.25 =
                    ' 500,000.
                    Me.AreaListPriceBruttoHUF = System.Math.Round(value / Me.Offices.AreaNettoForSale, 0, MidpointRounding.AwayFromZero)
                    Me.AreaListPriceNettoHUF = System.Math.Round(Me.AreaListPriceBruttoHUF / 1.25, 0, MidpointRounding.AwayFromZero)
                End If
            End If
        End Set
    End Property

    'ListPriceNetto
    Private _ListPriceNettoDEV As Double
    Public Property ListPriceNettoDEV() As Double
        Get
            Return _ListPriceNettoDEV
        End Get
        Set(ByVal value As Double)
            ' Net setters derive nothing. A net value entered directly is replaced the next time
            ' the matching gross price is set outside loading or saving.
            SetPropertyValue("ListPriceNettoDEV", _ListPriceNettoDEV, value)
        End Set
    End Property

    Private _ListPriceNettoHUF As Double
    Public Property ListPriceNettoHUF() As Double
        Get
            Return _ListPriceNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceNettoHUF", _ListPriceNettoHUF, value)
        End Set
    End Property

    'ListPriceBrutto
    Private _ListPriceBruttoDEVRent As Double
    ''' <summary>
    ''' Rent prices follow the same rules as sale prices and use the same AreaNettoForSale as
    ''' divisor.
    ''' </summary>
    Public Property ListPriceBruttoDEVRent() As Double
        Get
            Return _ListPriceBruttoDEVRent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceBruttoDEVRent", _ListPriceBruttoDEVRent, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' DEV rent net keeps two decimals, like DEV sale.
                Me.ListPriceNettoDEVRent = System.Math.Round(Me.ListPriceBruttoDEVRent / 1.25, 2, MidpointRounding.AwayFromZero)
                If Not Me.Offices Is Nothing AndAlso Me.Offices.AreaNettoForSale <> 0 Then
                    Me.AreaListPriceBruttoDEVRent = System.Math.Round(value / Me.Offices.AreaNettoForSale, 2, MidpointRounding.AwayFromZero)
                    Me.AreaListPriceNettoDEVRent = System.Math.Round(Me.AreaListPriceBruttoDEVRent / 1.25, 2, MidpointRounding.AwayFromZero)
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
            SetPropertyValue("ListPriceBruttoHUFRent", _ListPriceBruttoHUFRent, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' A gross of zero gives a net of zero; a negative gross rounds away from zero, so
                ' -1 / 1.25 = -0.8 is stored as -1.
                Me.ListPriceNettoHUFRent = System.Math.Round(Me.ListPriceBruttoHUFRent / 1.25, 0, MidpointRounding.AwayFromZero)
                If Not Me.Offices Is Nothing AndAlso Me.Offices.AreaNettoForSale <> 0 Then
                    Me.AreaListPriceBruttoHUFRent = System.Math.Round(value / Me.Offices.AreaNettoForSale, 0, MidpointRounding.AwayFromZero)
                    Me.AreaListPriceNettoHUFRent = System.Math.Round(Me.AreaListPriceBruttoHUFRent / 1.25, 0, MidpointRounding.AwayFromZero)
                End If
            End If
        End Set
    End Property

    'ListPriceNetto
    Private _ListPriceNettoDEVRent As Double
    Public Property ListPriceNettoDEVRent() As Double
        Get
            Return _ListPriceNettoDEVRent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceNettoDEVRent", _ListPriceNettoDEVRent, value)
        End Set
    End Property

    Private _ListPriceNettoHUFRent As Double
    Public Property ListPriceNettoHUFRent() As Double
        Get
            Return _ListPriceNettoHUFRent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceNettoHUFRent", _ListPriceNettoHUFRent, value)
        End Set
    End Property

    'PriceAreaBrutto
    Private _AreaListPriceBruttoDEV As Double
    ''' <summary>
    ''' The per-area setters only store their value; the gross setters and the Offices setter write
    ''' them.
    ''' </summary>
    Public Property AreaListPriceBruttoDEV() As Double
        Get
            Return _AreaListPriceBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaListPriceBruttoDEV", _AreaListPriceBruttoDEV, value)
        End Set
    End Property

    Private _AreaListPriceBruttoHUF As Double
    Public Property AreaListPriceBruttoHUF() As Double
        Get
            Return _AreaListPriceBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaListPriceBruttoHUF", _AreaListPriceBruttoHUF, value)
        End Set
    End Property

    'PriceAreaNEtto
    Private _AreaListPriceNettoDEV As Double
    Public Property AreaListPriceNettoDEV() As Double
        Get
            Return _AreaListPriceNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaListPriceNettoDEV", _AreaListPriceNettoDEV, value)
        End Set
    End Property

    Private _AreaListPriceNettoHUF As Double
    Public Property AreaListPriceNettoHUF() As Double
        Get
            Return _AreaListPriceNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaListPriceNettoHUF", _AreaListPriceNettoHUF, value)
        End Set
    End Property

    'PriceAreaBrutto
    Private _AreaListPriceBruttoDEVRent As Double
    Public Property AreaListPriceBruttoDEVRent() As Double
        Get
            Return _AreaListPriceBruttoDEVRent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaListPriceBruttoDEVRent", _AreaListPriceBruttoDEVRent, value)
        End Set
    End Property

    Private _AreaListPriceBruttoHUFRent As Double
    Public Property AreaListPriceBruttoHUFRent() As Double
        Get
            Return _AreaListPriceBruttoHUFRent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaListPriceBruttoHUFRent", _AreaListPriceBruttoHUFRent, value)
        End Set
    End Property

    'PriceAreaNEtto
    Private _AreaListPriceNettoDEVRent As Double
    Public Property AreaListPriceNettoDEVRent() As Double
        Get
            Return _AreaListPriceNettoDEVRent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaListPriceNettoDEVRent", _AreaListPriceNettoDEVRent, value)
        End Set
    End Property

    Private _AreaListPriceNettoHUFRent As Double
    Public Property AreaListPriceNettoHUFRent() As Double
        Get
            Return _AreaListPriceNettoHUFRent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AreaListPriceNettoHUFRent", _AreaListPriceNettoHUFRent, value)
        End Set
    End Property

    Private _NoteRow As String
    Public Property NoteRow() As String
        Get
            Return _NoteRow
        End Get
        Set(ByVal value As String)
            ' No Size attribute applies here, so the note uses XPO's default string column length,
            ' unlike the unlimited text fields.
            SetPropertyValue("NoteRow", _NoteRow, value)
        End Set
    End Property

End Class
