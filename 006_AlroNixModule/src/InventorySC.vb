' InventorySC is one count line of an inventory header, holding a product, its booked quantity
' QTT, the found quantity, their difference and the values derived from an average price. Setting
' QTT_Found or AveragePriceHUF recalculates the dependent difference and sums, and
' SetSurplusAndWant then splits the value difference into a surplus or a shortfall. These
' recalculations are skipped while the session loads or saves objects, so persisted values come
' back unchanged. Setting QTT triggers nothing, so it has to be set before the found quantity or
' the price for the derived values to reflect it.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering

''' <summary>
''' With no navigation entry and no New-list entry, lines are reached only through their header's
''' InventorySC collection.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class InventorySC
    Inherits BaseObject

#Region " Objects - property "
    Private _InventoryHeader As InventoryHeader
    ''' <summary>
    ''' Setting this reference also adds the line to the header's InventorySC collection through the
    ''' named association.
    ''' </summary>
    <Association("InventoryHeader-InventorySC", GetType(InventoryHeader))> _
    Public Property InventoryHeader() As InventoryHeader
        Get
            Return _InventoryHeader
        End Get
        Set(ByVal Value As InventoryHeader)
            SetPropertyValue(Of InventoryHeader)("InventoryHeader", _InventoryHeader, Value)
        End Set
    End Property

    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal Value As Products)
            SetPropertyValue(Of Products)("Products", _Products, Value)
        End Set
    End Property

    Private _QTT As Double
    Public Property QTT() As Double
        Get
            ' The value is rounded both when read and when written, so 1.23456 is stored and
            ' returned as 1.2346.
            Return Math.Round(_QTT, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, Math.Round(Value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Private _QTT_Found As Double
    Public Property QTT_Found() As Double
        Get
            Return Math.Round(_QTT_Found, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("QTT_Found", _QTT_Found, Math.Round(Value, 4, MidpointRounding.AwayFromZero))
            ' While XPO loads or saves, it assigns persisted values through these setters;
            ' recalculating at that moment would overwrite the stored sums.
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
                ' The raw value minus the rounded QTT is rounded to four decimals, so QTT 10 and
                ' found 7.5 give -2.5.
                Me.QTT_Different = Math.Round(Value - Me.QTT, 4, MidpointRounding.AwayFromZero)
                ' Example: QTT 10, QTT_Found 12 and AveragePriceHUF 150 give QTT_Different 2 and a
                ' found sum of 1800, rounded to whole units as in the price setter. SumAveragePriceHUF
                ' is read as stored and not recalculated in this setter.
                Me.SumAveragePriceHUF_Found = Math.Round(Me.AveragePriceHUF * Value, 0, MidpointRounding.AwayFromZero)
                ' This is negative when less was found than booked; for example, 1050 − 1500 =
                ' −450 becomes Want 450 in SetSurplusAndWant.
                Me.SumAveragePriceHUF_Different = Me.SumAveragePriceHUF_Found - Me.SumAveragePriceHUF
                SetSurplusAndWant()
            End If
        End Set
    End Property
    Private _QTT_Different As Double
    Public Property QTT_Different() As Double
        Get
            Return Math.Round(_QTT_Different, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("QTT_Different", _QTT_Different, Math.Round(Value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    ''' <summary>
    ''' Unlike the quantities, the price is stored unrounded.
    ''' </summary>
    Private _AveragePriceHUF As Double
    Public Property AveragePriceHUF() As Double
        Get
            Return _AveragePriceHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("AveragePriceHUF", _AveragePriceHUF, Value)
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
                ' Here the sums are rounded to whole units, so 150.5 × 3 = 451.5 becomes 452.
                ' QTT_Different is used as stored, and Surplus and Want follow the new
                ' difference.
                Me.SumAveragePriceHUF_Found = Math.Round(Me.AveragePriceHUF * Me.QTT_Found, 0, MidpointRounding.AwayFromZero)
                Me.SumAveragePriceHUF = Math.Round(Me.AveragePriceHUF * Me.QTT, 0, MidpointRounding.AwayFromZero)
                Me.SumAveragePriceHUF_Different = Math.Round(Me.AveragePriceHUF * Me.QTT_Different, 0, MidpointRounding.AwayFromZero)
                SetSurplusAndWant()
            End If
        End Set
    End Property

    ''' <summary>
    ''' A positive difference becomes Surplus, and Want is set to 0. Zero or a negative difference
    ''' becomes Want = |difference| with Surplus 0, so −450 gives Want 450, and 0 leaves both at 0.
    ''' After this runs, at most one of the two is nonzero.
    ''' </summary>
    Private Sub SetSurplusAndWant()
        If Me.SumAveragePriceHUF_Different > 0 Then
            Me.SumAveragePriceHUF_Surplus = Me.SumAveragePriceHUF_Different
            Me.SumAveragePriceHUF_Want = 0
        Else
            Me.SumAveragePriceHUF_Want = Math.Abs(Me.SumAveragePriceHUF_Different)
            Me.SumAveragePriceHUF_Surplus = 0
        End If
    End Sub

    ''' <summary>
    ''' This sum is stored as given, without the four-decimal rounding; both callers already round
    ''' it to whole units.
    ''' </summary>
    Private _SumAveragePriceHUF_Found As Double
    Public Property SumAveragePriceHUF_Found() As Double
        Get
            Return _SumAveragePriceHUF_Found
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("SumAveragePriceHUF_Found", _SumAveragePriceHUF_Found, Value)
        End Set
    End Property
    Private _SumAveragePriceHUF As Double
    Public Property SumAveragePriceHUF() As Double
        Get
            Return Math.Round(_SumAveragePriceHUF, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("SumAveragePriceHUF", _SumAveragePriceHUF, Math.Round(Value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    Private _SumAveragePriceHUF_Different As Double
    Public Property SumAveragePriceHUF_Different() As Double
        Get
            Return Math.Round(_SumAveragePriceHUF_Different, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("SumAveragePriceHUF_Different", _SumAveragePriceHUF_Different, Math.Round(Value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property

    ''' <summary>
    ''' Only SetSurplusAndWant writes Surplus and Want here.
    ''' </summary>
    Private _SumAveragePriceHUF_Surplus As Double
    Public Property SumAveragePriceHUF_Surplus() As Double
        Get
            Return _SumAveragePriceHUF_Surplus
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("SumAveragePriceHUF_Surplus", _SumAveragePriceHUF_Surplus, Value)
        End Set
    End Property

    Private _SumAveragePriceHUF_Want As Double
    Public Property SumAveragePriceHUF_Want() As Double
        Get
            Return _SumAveragePriceHUF_Want
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("SumAveragePriceHUF_Want", _SumAveragePriceHUF_Want, Value)
        End Set
    End Property


#End Region

#Region " Initialize "

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub

    ''' <summary>
    ''' AfterConstruction adds no defaults, so a new line starts with zero quantities and sums until
    ''' its setters run.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'place your initialization code here.
    End Sub

#End Region


End Class
