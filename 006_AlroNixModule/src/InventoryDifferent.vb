' Stores one line of an inventory comparison for a product under an InventoryHeader, keeping
' several quantities (QTT_SC_Free, QTT_SC_Found, QTT_PDA, QTT_In, QTT_Out) and two price totals
' side by side. The class calculates nothing itself. Each property is a plain XPO field written
' through SetPropertyValue, so other code fills in the values and they are stored as given.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
''' <summary>
''' CreatableItem(False) keeps the type out of the New menu and NavigationItem(False) keeps it out
''' of navigation, so these lines are reached through their header. DeferredDeletion(False) makes a
''' delete remove the database row outright instead of marking it deleted.
''' </summary>
<CreatableItem(False)> _
<DeferredDeletion(False)> _
<NavigationItem(False)> _
<DefaultClassOptions()> _
Public Class InventoryDifferent
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Dim _InventoryHeader As InventoryHeader
    ''' <summary>
    ''' This is one end of the named InventoryHeader-InventoryDifferent association. The name must
    ''' match the one on the header's collection for XPO to pair the two ends.
    ''' </summary>
    <Association("InventoryHeader-InventoryDifferent")> _
    Public Property InventoryHeader() As InventoryHeader
        Get
            Return _InventoryHeader
        End Get
        Set(ByVal value As InventoryHeader)
            ' SetPropertyValue raises change notification only when the value actually differs,
            ' and that notification is how XAF views and the unit of work see the edit.
            SetPropertyValue("InventoryHeader", _InventoryHeader, value)
        End Set
    End Property
    Dim _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property
    Dim _QTT_SC_Free As Double
    Public Property QTT_SC_Free() As Double
        Get
            Return _QTT_SC_Free
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_SC_Free", _QTT_SC_Free, value)
        End Set
    End Property
    Dim _QTT_SC_Found As Double
    Public Property QTT_SC_Found() As Double
        Get
            Return _QTT_SC_Found
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_SC_Found", _QTT_SC_Found, value)
        End Set
    End Property
    Dim _QTT_PDA As Double
    Public Property QTT_PDA() As Double
        Get
            Return _QTT_PDA
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_PDA", _QTT_PDA, value)
        End Set
    End Property
    Dim _SumPriceHUF As Double
    Public Property SumPriceHUF() As Double
        Get
            Return _SumPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceHUF", _SumPriceHUF, value)
        End Set
    End Property
    Dim _SumPriceDEV As Double
    Public Property SumPriceDEV() As Double
        Get
            Return _SumPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("SumPriceDEV", _SumPriceDEV, value)
        End Set
    End Property
    Dim _QTT_In As Double
    Public Property QTT_In() As Double
        Get
            Return _QTT_In
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_In", _QTT_In, value)
        End Set
    End Property
    Dim _QTT_Out As Double
    Public Property QTT_Out() As Double
        Get
            Return _QTT_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Out", _QTT_Out, value)
        End Set
    End Property
    ''' <summary>
    ''' Left empty, so a new line starts with every quantity and total at zero and with no header or
    ''' product.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub


End Class
