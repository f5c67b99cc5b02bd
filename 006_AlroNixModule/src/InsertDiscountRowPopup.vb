' Non-persistent input form for a discount row on an offer. The user names the row, gives a
' description and enters either a discount percentage or a fixed discount amount, in HUF or in the
' offer's other currency. AfterConstruction fixes the quantity at 1 and the unit at the 'DB' unit.
' The class-level appearance rules use the linked OfferOutHeader, and whichever discount field
' already holds a value, to decide which fields are shown and editable.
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
Imports DevExpress.Persistent.Base.General
Imports DevExpress.XtraEditors


''' <summary>
''' QTT, Units and SUMFinalPrice are always read-only, and OfferOutHeader is always hidden. A
''' positive percent locks both amount fields, and a positive amount locks the percent, so only one
''' form of discount is entered at a time. When the header currency short name is HUF,
''' DiscountPriceDEV is hidden; otherwise DiscountPriceHUF is hidden, leaving one amount field.
''' </summary>
<NonPersistent, NavigationItem(False), CreatableItem(False), DefaultClassOptions, _
Appearance("Disable QTT, Units", AppearanceItemType.ViewItem, "1=1", TargetItems:="QTT;Units", Enabled:=False), _
Appearance("Disable SUMFinalPrice", AppearanceItemType.ViewItem, "1=1", TargetItems:="SUMFinalPrice", Enabled:=False), _
Appearance("Disable DiscountPriceHUF and DiscountPriceDEV", AppearanceItemType.ViewItem, "DiscountPercent>0", TargetItems:="DiscountPriceHUF;DiscountPriceDEV", Enabled:=False), _
Appearance("Disable DiscountPercent", AppearanceItemType.ViewItem, "DiscountPriceHUF > 0 Or DiscountPriceDEV > 0", TargetItems:="DiscountPercent", Enabled:=False), _
    Appearance("Hide DiscountPriceHUF if CurrencyName is HUF", AppearanceItemType.ViewItem, "OfferOutHeader.CurrencyName.ShortName='HUF'", TargetItems:="DiscountPriceDEV", Visibility:=ViewItemVisibility.Hide), _
   Appearance("Hide DiscountPriceDEV if CurrencyName is not HUF", AppearanceItemType.ViewItem, "OfferOutHeader.CurrencyName.ShortName<>'HUF'", TargetItems:="DiscountPriceHUF", Visibility:=ViewItemVisibility.Hide), _
    Appearance("Hide OfferOutHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="OfferOutHeader", Visibility:=ViewItemVisibility.Hide)> _
Public Class InsertDiscountRowPopup
    Inherits BaseObject

    Private _Row_Group1 As String
    Private _Row_Group2 As String
    ''' <summary>
    ''' Default row title shown in the form; the user can overwrite it.
    ''' </summary>
    Private _ShortName As String = "Kedvezmény"
    Private _Description As String
    Private _DiscountPriceHUF As Double
    Private _DiscountPriceDEV As Double
    Private _Units As Units
    Private _DiscountPercent As Double
    Private _QTT As Double
    Private _OfferOutHeader As OfferOutHeader
    Private _SUMFinalPrice As Double

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        ' Quantity is fixed at one, and the UI cannot change it because QTT is hidden and
        ' disabled.
        Me.QTT = 1
        ' Looks up the unit whose ShortName is 'DB' in the same session; Units stays Nothing if no
        ' such record exists.
        Me.Units = Me.Session.FindObject(Of Units)(CriteriaOperator.Parse("ShortName='DB'"))

    End Sub

    Public Property Row_Group1 As String
        Get
            Return _Row_Group1
        End Get
        Set(value As String)
            SetPropertyValue("Row_Group1", _Row_Group1, value)
        End Set
    End Property

    Public Property Row_Group2 As String
        Get
            Return _Row_Group2
        End Get
        Set(value As String)
            SetPropertyValue("Row_Group2", _Row_Group2, value)
        End Set
    End Property

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' ImmediatePostData pushes each edit to the object at once, so the percent/amount lock rules
    ''' re-evaluate while the user works rather than only when the form is left.
    ''' </summary>
    <ImmediatePostData()>
    Public Property DiscountPriceHUF As Double
        Get
            Return _DiscountPriceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("DiscountPriceHUF", _DiscountPriceHUF, value)
        End Set
    End Property

    <ImmediatePostData()>
    Public Property DiscountPriceDEV As Double
        Get
            Return _DiscountPriceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("DiscountPriceDEV", _DiscountPriceDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the UI; its value comes from AfterConstruction, not from the user.
    ''' </summary>
    <Browsable(False)>
    Public Property Units As Units
        Get
            Return _Units
        End Get
        Set(value As Units)
            SetPropertyValue("Units", _Units, value)
        End Set
    End Property

    <Browsable(False)>
    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property

    ''' <summary>
    ''' Any value above zero disables both amount fields through the appearance rules.
    ''' </summary>
    <ImmediatePostData()>
    Public Property DiscountPercent As Double
        Get
            Return _DiscountPercent
        End Get
        Set(value As Double)
            SetPropertyValue("DiscountPercent", _DiscountPercent, value)
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the form is shown, because both currency visibility rules read
    ''' OfferOutHeader.CurrencyName.ShortName through it.
    ''' </summary>
    Public Property OfferOutHeader As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(value As OfferOutHeader)
            SetPropertyValue("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property


    ''' <summary>
    ''' Disabled by an appearance rule, so it only changes when set from code.
    ''' </summary>
    <ImmediatePostData()>
    Public Property SUMFinalPrice As Double
        Get
            Return _SUMFinalPrice
        End Get
        Set(value As Double)
            SetPropertyValue("SUMFinalPrice", _SUMFinalPrice, value)
        End Set
    End Property

End Class
