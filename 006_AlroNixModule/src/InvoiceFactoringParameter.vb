' Stores the factoring settings that an invoice points to through its InvoiceFactoringParameter
' reference. InvoiceFactoringRows reads InterestPercent, InterestPercentMonth, RiskPercent and
' GracePeriod from this object each time a row is saved, to work out its fee, risk, interest and
' capital amounts. Every property setter goes through XPO's SetPropertyValue, so edits are
' change-tracked and persisted with the session that owns the object.
Imports Microsoft.VisualBasic
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' NavigationItem(False) keeps the class out of the navigation and CreatableItem(False) keeps it
''' out of the New menu, so records are reached from the objects that reference them.
''' </summary>
<NavigationItem(False), CreatableItem(False), DefaultClassOptions()> _
Public Class InvoiceFactoringParameter
    Inherits BaseObject
    ''' <summary>
    ''' XPO needs this session constructor to create and load instances inside a unit of work.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _LiquidAssets As LiquidAssets
    Public Property LiquidAssets() As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            ' Going through SetPropertyValue raises change notification and marks the object
            ' modified; writing the backing field directly would bypass both.
            SetPropertyValue("LiquidAssets", _LiquidAssets, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    ''' <summary>
    ''' Yearly interest percent, such as 12 for 12%, used by a row only when its factoring header's
    ''' own InterestPercent is not positive.
    ''' </summary>
    Private _InterestPercent As Double
    Public Property InterestPercent() As Double
        Get
            Return _InterestPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("InterestPercent", _InterestPercent, value)
        End Set
    End Property

    ''' <summary>
    ''' Percent of the invoice's gross total charged as a fee for each started 30-day block of
    ''' interest days.
    ''' </summary>
    Private _InterestPercentMonth As Double
    Public Property InterestPercentMonth() As Double
        Get
            Return _InterestPercentMonth
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("InterestPercentMonth", _InterestPercentMonth, value)
        End Set
    End Property

    ''' <summary>
    ''' Percent of the gross total held back as the risk amount; 2 on a total of 100000 gives 2000.
    ''' </summary>
    Private _RiskPercent As Double
    Public Property RiskPercent() As Double
        Get
            Return _RiskPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("RiskPercent", _RiskPercent, value)
        End Set
    End Property

    ''' <summary>
    ''' Days added to the span between execution and payment dates before interest and fee are
    ''' worked out.
    ''' </summary>
    Private _GracePeriod As Int64
    Public Property GracePeriod() As Int64
        Get
            Return _GracePeriod
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("GracePeriod", _GracePeriod, value)
        End Set
    End Property


    Private _Controlling_Interest As Controlling
    Public Property Controlling_Interest() As Controlling
        Get
            Return _Controlling_Interest
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling_Interest", _Controlling_Interest, value)
        End Set
    End Property

    Private _Controlling_Risk As Controlling
    Public Property Controlling_Risk() As Controlling
        Get
            Return _Controlling_Risk
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling_Risk", _Controlling_Risk, value)
        End Set
    End Property

    Private _Controlling_Fee As Controlling
    Public Property Controlling_Fee() As Controlling
        Get
            Return _Controlling_Fee
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling_Fee", _Controlling_Fee, value)
        End Set
    End Property

    Private _ReportData_Question As ReportData
    Public Property ReportData_Question() As ReportData
        Get
            Return _ReportData_Question
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportData_Question", _ReportData_Question, value)
        End Set
    End Property
End Class
