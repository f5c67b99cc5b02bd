Imports DevExpress.ExpressApp.DC
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Non-persistent input for a popup: the values are collected for the chosen action and never
''' stored.
''' </summary>
<DefaultClassOptions, NonPersistent, NavigationItem(False), CreatableItem(False)>
Public Class ChartOfAccountsYearPopup
    Inherits BaseObject
    Dim _AccountYear As Long
    ''' <summary>
    ''' Inclusive range 2001 to the current calendar year, checked on save.
    ''' </summary>
    <RuleRange("ChartOfAccountYearPopup-AccountYear", DefaultContexts.Save, "2001", "GetYear(LocalDateTimeToday())", ParametersMode.Expression)>
    Public Property AccountYear As Long
        Get
            Return _AccountYear
        End Get
        Set(ByVal Value As Long)
            SetPropertyValue("AccountYear", _AccountYear, Value)
        End Set
    End Property

    Private _AccountYearPrev As Long

    ''' <summary>
    ''' Starts at 0, which fails the range rule until a year is entered.
    ''' </summary>
    <RuleRange("ChartOfAccountYearPopup-AccountYearPrev", DefaultContexts.Save, "2001", "GetYear(LocalDateTimeToday())", ParametersMode.Expression)>
    Public Property AccountYearPrev() As Long
        Get
            Return _AccountYearPrev
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("AccountYearPrev", _AccountYearPrev, value)
        End Set
    End Property
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
        ' In your constructor, you can assign values to properties depending on context 
        ' (is object being cloned, inherited or loaded from a database).
    End Sub
    ''' <summary>
    ''' The default is the current calendar year, which falls within 2001 to the current year and
    ''' passes validation.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Set DefaultValue to properties here, NOT for a constructor.
        AccountYear = Year(Now)
    End Sub

End Class
