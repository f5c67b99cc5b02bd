' Holds in memory two values that mirror fields of PricingActionRows: a percent tied to the HUF
' list price and an additional-discount flag. Each value is paired with a Boolean whose name ends
' in _Change. NonPersistent means XPO creates no table and never saves these objects.
' AfterConstruction sets both _Change flags to False, so a fresh instance starts with neither one
' set.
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

<DefaultClassOptions()> _
 <NonPersistent()> _
 <NavigationItem(False)> _
<CreatableItem(False)> _
Public Class PricingActionRowsSet_PopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Both flags already default to False, so these assignments only make the starting state
    ''' explicit. They go through SetPropertyValue like any later change.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ListPriceHUFPercent_Change = False
        IsAdditionalDiscount_Change = False
    End Sub

    ''' <summary>
    ''' ListPriceHUFPercent is a plain Double with no range check. A value such as 10 is stored as
    ''' 10, and nothing in this class applies it to any price.
    ''' </summary>
    Public Property ListPriceHUFPercent() As Double
        Get
            Return _ListPriceHUFPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceHUFPercent", _ListPriceHUFPercent, value)
        End Set
    End Property

    Private _ListPriceHUFPercent As Double

    Public Property ListPriceHUFPercent_Change() As Boolean
        Get
            Return _ListPriceHUFPercent_Change
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("ListPriceHUFPercent_Change", _ListPriceHUFPercent_Change, value)
        End Set
    End Property

    Private _ListPriceHUFPercent_Change As Boolean

    ''' <summary>
    ''' IsAdditionalDiscount holds the value itself, kept apart from IsAdditionalDiscount_Change.
    ''' Because of that, a False here can be told apart from a field the user never touched.
    ''' </summary>
    Public Property IsAdditionalDiscount() As Boolean
        Get
            Return _IsAdditionalDiscount
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsAdditionalDiscount", _IsAdditionalDiscount, value)
        End Set
    End Property

    Private _IsAdditionalDiscount As Boolean

    Public Property IsAdditionalDiscount_Change() As Boolean
        Get
            Return _IsAdditionalDiscount_Change
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsAdditionalDiscount_Change", _IsAdditionalDiscount_Change, value)
        End Set
    End Property

    Private _IsAdditionalDiscount_Change As Boolean

End Class
