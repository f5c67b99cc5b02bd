' Holds one invoice inside a factoring batch and computes the fee, risk, interest and capital
' amounts for it. OnSaving calls RecalculateValues, which combines the invoice's gross total and
' payment date, the batch's execution date and interest, and the invoice's factoring parameter.
' The steps must run in order: risk first, then interest on the total less risk, then capital as
' the remainder.
Imports Microsoft.VisualBasic
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors
Imports System.Linq.Expressions


<NavigationItem(False), CreatableItem(False), DefaultClassOptions()> _
Public Class InvoiceFactoringRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, so loaded rows keep their stored
    ''' amounts.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        InterestValueHUF = 0
        CapitalValueHUF = 0
        RiskValueHUF = 0
    End Sub

    ''' <summary>
    ''' Amounts are derived on every save, so edits made directly to them are overwritten unless
    ''' the invoice, its factoring parameter or the factoring header is missing.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Rows being deleted are not recalculated; only live rows get fresh amounts.
        If Not IsDeleted Then
            RecalculateValues()
        End If
    End Sub

    Private _InvoiceFactoringHeader As InvoiceFactoringHeader
    ''' <summary>
    ''' The association name must match the collection on InvoiceFactoringHeader for XPO to link
    ''' both ends.
    ''' </summary>
    <Association("InvoiceFactoringHeader-InvoiceFactoringRows", GetType(InvoiceFactoringHeader))> _
    Public Property InvoiceFactoringHeader() As InvoiceFactoringHeader
        Get
            Return _InvoiceFactoringHeader
        End Get
        Set(ByVal value As InvoiceFactoringHeader)
            SetPropertyValue("InvoiceFactoringHeader", _InvoiceFactoringHeader, value)
        End Set
    End Property

    Private _InvoiceHeader As InvoiceHeader
    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property

    Private _InterestValueHUF As Double
    Public Property InterestValueHUF() As Double
        Get
            Return _InterestValueHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("InterestValueHUF", _InterestValueHUF, value)
        End Set
    End Property

    Private _CapitalValueHUF As Double
    Public Property CapitalValueHUF() As Double
        Get 
            Return _CapitalValueHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CapitalValueHUF", _CapitalValueHUF, value)
        End Set
    End Property

    Private _RiskValueHUF As Double
    Public Property RiskValueHUF() As Double
        Get
            Return _RiskValueHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("RiskValueHUF", _RiskValueHUF, value)
        End Set
    End Property

    Private _FeeValueHUF As Double
    Public Property FeeValueHUF() As Double
        Get
            Return _FeeValueHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("FeeValueHUF", _FeeValueHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' Working value set by RecalculateValues as a yearly fraction, not a percent.
    ''' </summary>
    Private _DiscountInterestPercent As Double

    Private _InterestDay As Int64
    Private Sub RecalculateValues()
        ' If any of these references is missing, the method returns early and the amounts keep
        ' their previous values.
        If Me.InvoiceHeader Is Nothing Then Return
        If Me.InvoiceHeader.InvoiceFactoringParameter Is Nothing Then Return
        If Me.InvoiceFactoringHeader Is Nothing Then Return

        Dim _InterestPercent As Double = 0D
        If Me.InvoiceFactoringHeader.InterestPercent > 0 Then
            _InterestPercent = Me.InvoiceFactoringHeader.InterestPercent
        Else
            _InterestPercent = Me.InvoiceHeader.InvoiceFactoringParameter.InterestPercent
        End If

        ' Example: payment 61 days after execution with a 5-day grace period gives 66 interest
        ' days.
        _InterestDay = DateDiff(DateInterval.Day, Me.InvoiceFactoringHeader.DateExecution, _InvoiceHeader.DatePayment) + Me.InvoiceHeader.InvoiceFactoringParameter.GracePeriod
        ' Turns the nominal rate into a discount rate, 360·i/(360+i·n) with i as a fraction; at
        ' 12% and 66 days, 43.2/367.92 ≈ 0.11742.
        _DiscountInterestPercent = (360 * _InterestPercent / 100) / (360 + (_InterestPercent / 100) * _InterestDay)
        ' számolni kell kamatot, kezelési költséget
        Me.FeeValueHUF = Math.Round((_InterestDay \ 30 + 1) * (Me.InvoiceHeader.InvoiceFactoringParameter.InterestPercentMonth / 100) * Me.InvoiceHeader.TotalBruttoHUF, 0, MidpointRounding.AwayFromZero)
        Me.RiskValueHUF = Math.Round(Me.InvoiceHeader.TotalBruttoHUF * Me.InvoiceHeader.InvoiceFactoringParameter.RiskPercent / 100, 0, MidpointRounding.AwayFromZero)
        ' Uses RiskValueHUF, so it must follow the risk line: 98000·66·0.11742/360 ≈ 2109.6,
        ' rounded to 2110.
        Me.InterestValueHUF = Math.Round((Me.InvoiceHeader.TotalBruttoHUF - Me.RiskValueHUF) * _InterestDay * _DiscountInterestPercent / 360, 0, MidpointRounding.AwayFromZero)
        ' The remainder after all three deductions: 100000−2110−2000−1500 = 94390.
        Me.CapitalValueHUF = Math.Round(Me.InvoiceHeader.TotalBruttoHUF - Me.InterestValueHUF - Me.RiskValueHUF - Me.FeeValueHUF, 0, MidpointRounding.AwayFromZero)
    End Sub
End Class
