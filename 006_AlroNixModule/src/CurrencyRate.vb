' Persisted exchange rate row that links a CurrencyName and a LiquidAssets record to a validity
' date and three rates: average, purchase and selling. CurrencyName.MNBCurrencyRate reads these
' rows back by matching CurrencyName and IsMNB = True, so both fields decide whether a rate
' appears there. The list view offers predefined filters on DateValid.
Imports System
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


''' <summary>
''' The filters compare DateValid with the current date, with the last work week (start inclusive,
''' end exclusive), and with the current month through the Outlook interval function. The last
''' filter has empty criteria, so it applies no restriction.
''' </summary>
<DefaultClassOptions> _
<NavigationItem("FinancialStock")> _
<DevExpress.ExpressApp.SystemModule.ListViewFilter("Mai", "[DateValid] = '@CurrentDate'")> _
<DevExpress.ExpressApp.SystemModule.ListViewFilter("Elmúlt hét", "[DateValid] >= '@LastWorkWeekStart' AND [DateValid] < '@LastWorkWeekEnd'")> _
<DevExpress.ExpressApp.SystemModule.ListViewFilter("Elmúlt hónap", " IsOutlookIntervalEarlierThisMonth(DateValid)=True")> _
<DevExpress.ExpressApp.SystemModule.ListViewFilter("Összes", "", True)> _
Public Class CurrencyRate
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            ' SetPropertyValue stores the value and raises the change notification, so the object
            ' is marked modified and bound editors refresh. Every setter in this class follows the
            ' same pattern.
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _LiquidAssets As LiquidAssets
    Public Property LiquidAssets() As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue("LiquidAssets", _LiquidAssets, value)
        End Set
    End Property

    Private _DateValid As Date
    Public Property DateValid() As Date
        Get
            Return _DateValid
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateValid", _DateValid, value)
        End Set
    End Property

    Private _RateAverage As Double
    Public Property RateAverage() As Double
        Get
            Return _RateAverage
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("RateAverage", _RateAverage, value)
        End Set
    End Property

    Private _RatePurchase As Double
    Public Property RatePurchase() As Double
        Get
            Return _RatePurchase
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("RatePurchase", _RatePurchase, value)
        End Set
    End Property

    Private _RateSelling As Double
    Public Property RateSelling() As Double
        Get
            Return _RateSelling
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("RateSelling", _RateSelling, value)
        End Set
    End Property

    Private _Active As Boolean
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Active", _Active, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts as False on new objects, so a rate stays out of CurrencyName.MNBCurrencyRate until it
    ''' is explicitly flagged.
    ''' </summary>
    Private _IsMNB As Boolean = False
    Public Property IsMNB() As Boolean
        Get
            Return _IsMNB
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsMNB", _IsMNB, value)
        End Set
    End Property

End Class
