' Holds one line of an inventory count for a StorageInRows entry, comparing the expected QTT with
' the counted QTT_Found and pricing both at AveragePriceHUF. Setting QTT_Found or AveragePriceHUF
' recomputes the quantity difference and the price totals, then calls SetSurplusAndWant to split
' the signed price difference into a non-negative surplus or want. The recomputation is skipped
' while the session is loading or saving, so stored figures are read back unchanged. Setting QTT
' triggers nothing, so it must be set before the other two for the derived figures to use it.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

<CreatableItem(False)> _
<NavigationItem(False)> _
<DefaultClassOptions()> _
Public Class InventorySIR
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Dim _InventoryHeader As InventoryHeader
    <Association("InventoryHeader-InventorySIR")> _
    Public Property InventoryHeader() As InventoryHeader
        Get
            Return _InventoryHeader
        End Get
        Set(ByVal value As InventoryHeader)
            SetPropertyValue("InventoryHeader", _InventoryHeader, value)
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
    Dim _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property
    Dim _QTT_Found As Double
    Public Property QTT_Found() As Double
        Get
            ' Quantities are rounded to four decimals both on write and on read, with halves going
            ' away from zero, e.g. 2.00005 becomes 2.0001.
            Return Math.Round(_QTT_Found, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Found", _QTT_Found, Math.Round(value, 4, MidpointRounding.AwayFromZero))
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Uses the incoming value rather than the stored field. With QTT 10 and a count of
                ' 12, QTT_Different is 2. At AveragePriceHUF 150.5 the found total is 1806, and
                ' with SumAveragePriceHUF at 1505 the difference comes to 301.
                QTT_Different = Math.Round(value - QTT, 4, MidpointRounding.AwayFromZero)
                SumAveragePriceHUF_Found = Math.Round(AveragePriceHUF * value, 0, MidpointRounding.AwayFromZero)
                ' Relies on SumAveragePriceHUF having already been computed by the AveragePriceHUF
                ' setter, because it is not refreshed here.
                SumAveragePriceHUF_Different = SumAveragePriceHUF_Found - SumAveragePriceHUF
                SetSurplusAndWant()
            End If
        End Set
    End Property
    Dim _QTT_Different As Double
    Public Property QTT_Different() As Double
        Get
            Return Math.Round(_QTT_Different, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Different", _QTT_Different, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Dim _AveragePriceHUF As Double
    Public Property AveragePriceHUF() As Double
        Get
            Return _AveragePriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AveragePriceHUF", _AveragePriceHUF, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                SumAveragePriceHUF_Found = Math.Round(AveragePriceHUF * QTT_Found, 0, MidpointRounding.AwayFromZero)
                ' Money totals are rounded to whole units, e.g. a price of 150.5 at QTT 10 gives
                ' 1505. QTT_Found and QTT_Different are read as currently stored.
                SumAveragePriceHUF = Math.Round(AveragePriceHUF * QTT, 0, MidpointRounding.AwayFromZero)
                SumAveragePriceHUF_Different = Math.Round(AveragePriceHUF * QTT_Different, 0, MidpointRounding.AwayFromZero)
                SetSurplusAndWant()
            End If
        End Set
    End Property
    Dim _SumAveragePriceHUF_Found As Double
    Public Property SumAveragePriceHUF_Found() As Double
        Get
            Return _SumAveragePriceHUF_Found
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceHUF_Found", _SumAveragePriceHUF_Found, value)
        End Set
    End Property
    Dim _SumAveragePriceHUF As Double
    Public Property SumAveragePriceHUF() As Double
        Get
            Return Math.Round(_SumAveragePriceHUF, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceHUF", _SumAveragePriceHUF, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Dim _SumAveragePriceHUF_Different As Double
    Public Property SumAveragePriceHUF_Different() As Double
        Get
            Return Math.Round(_SumAveragePriceHUF_Different, 4, MidpointRounding.AwayFromZero)
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceHUF_Different", _SumAveragePriceHUF_Different, Math.Round(value, 4, MidpointRounding.AwayFromZero))
        End Set
    End Property
    Dim _SumAveragePriceHUF_Surplus As Double
    Public Property SumAveragePriceHUF_Surplus() As Double
        Get
            Return _SumAveragePriceHUF_Surplus
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceHUF_Surplus", _SumAveragePriceHUF_Surplus, value)
        End Set
    End Property
    Dim _SumAveragePriceHUF_Want As Double
    Public Property SumAveragePriceHUF_Want() As Double
        Get
            Return _SumAveragePriceHUF_Want
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumAveragePriceHUF_Want", _SumAveragePriceHUF_Want, value)
        End Set
    End Property
    ''' <summary>
    ''' A positive difference becomes surplus. Zero or a negative difference goes to want as its
    ''' absolute value, so at most one of the two is non-zero. For example, 301 gives Surplus 301
    ''' and Want 0, -301 gives Surplus 0 and Want 301, and 0 gives both 0.
    ''' </summary>
    Private Sub SetSurplusAndWant()
        If SumAveragePriceHUF_Different > 0 Then
            SumAveragePriceHUF_Surplus = SumAveragePriceHUF_Different
            SumAveragePriceHUF_Want = 0
        Else
            SumAveragePriceHUF_Surplus = 0
            SumAveragePriceHUF_Want = Math.Abs(SumAveragePriceHUF_Different)
        End If
    End Sub
    ''' <summary>
    ''' Empty, so a new line starts with every figure at zero.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

End Class
