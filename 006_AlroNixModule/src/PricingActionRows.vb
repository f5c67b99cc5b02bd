' One row of a pricing action. It belongs to a PricingActionHeader through the association the
' header exposes as PricingActionRows, and it holds a product, two list prices, a quantity range
' and an additional-discount flag. All values are stored as entered through SetPropertyValue. The
' class computes nothing, and AfterConstruction sets no values.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
''' <summary>
''' The class is hidden from the navigation menu and the New action, so rows are not created from
''' the main menus.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class PricingActionRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' In this place you can initialize your business objects' default property values.
        ' Do not place initialization code within property setters.
    End Sub

    ''' <summary>
    ''' This association name matches PricingActionHeader.PricingActionRows. Setting this property
    ''' moves the row into that header's collection, and setting it to Nothing takes the row out.
    ''' </summary>
    <Association("PricingActionHeader-PricingActionRows", GetType(PricingActionHeader))> _
    Public Property PricingActionHeader() As PricingActionHeader
        Get
            Return _PricingActionHeader
        End Get
        Set(ByVal value As PricingActionHeader)
            SetPropertyValue(Of PricingActionHeader)("PricingActionHeader", _PricingActionHeader, value)
        End Set
    End Property
    Private _PricingActionHeader As PricingActionHeader
    ''' <summary>
    ''' Products is a plain reference with no association, so a product keeps no list of the pricing
    ''' rows that use it.
    ''' </summary>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property
    Private _Products As Products

    ''' <summary>
    ''' ListPriceHUF and ListPriceDEV are independent Doubles. Nothing here converts one into the
    ''' other, so changing one leaves the other as it was.
    ''' </summary>
    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceHUF", _ListPriceHUF, value)
        End Set
    End Property
    Private _ListPriceHUF As Double

    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceDEV", _ListPriceDEV, value)
        End Set
    End Property

    Private _ListPriceDEV As Double

    ''' <summary>
    ''' QTT_From and QTT_To both start at 0. No rule keeps From at or below To, so a row with From
    ''' 10 and To 5 is stored unchanged.
    ''' </summary>
    Public Property QTT_From() As Double
        Get
            Return _QTT_From
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_From", _QTT_From, value)
        End Set
    End Property
    Private _QTT_From As Double

    Public Property QTT_To() As Double
        Get
            Return _QTT_To
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT_To", _QTT_To, value)
        End Set
    End Property
    Private _QTT_To As Double

    Public Property IsAdditionalDiscount() As Boolean
        Get
            Return _IsAdditionalDiscount
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsAdditionalDiscount", _IsAdditionalDiscount, value)
        End Set
    End Property
    ''' <summary>
    ''' The field initializer makes the flag False for a new row. For a stored row, the loaded value
    ''' replaces it.
    ''' </summary>
    Private _IsAdditionalDiscount As Boolean = False
End Class
