' Holds one day-of-week and time entry in an AlertPeriod's weekly collection. It is linked through
' the "AlertPeriod-AlertPeriodWeekly" association. The hour and minute are range-checked on save,
' and DisplayName combines the day and time into a Hungarian caption.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class AlertPeriodWeekly
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _AlertPeriod As AlertPeriod
    ''' <summary>
    ''' The association name must match the one on AlertPeriod.AlertPeriodWeekly. Setting the parent
    ''' puts the row into that parent's collection.
    ''' </summary>
    <Association("AlertPeriod-AlertPeriodWeekly", GetType(AlertPeriod))> _
    Public Property AlertPeriod() As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(ByVal value As AlertPeriod)
            SetPropertyValue("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property
    ''' <summary>
    ''' An eDayOfWeek enum value, with no validation rule attached.
    ''' </summary>
    Dim _DayOfWeek As eDayOfWeek
    Public Property DayOfWeek() As eDayOfWeek
        Get
            Return _DayOfWeek
        End Get
        Set(ByVal value As eDayOfWeek)
            SetPropertyValue("DayOfWeek", _DayOfWeek, value)
        End Set
    End Property
    ''' <summary>
    ''' Kept with the row, but DisplayName does not use it.
    ''' </summary>
    Dim _AlertTime As Date
    Public Property AlertTime() As Date
        Get
            Return _AlertTime
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("AlertTime", _AlertTime, value)
        End Set
    End Property
    Dim _AlertHoure As Long
    ''' <summary>
    ''' The range rule fires only in the Save context, so an out-of-range hour blocks saving rather
    ''' than editing.
    ''' </summary>
    <RuleRange("AlertPeriodWeekly.AlertHoure", DefaultContexts.Save, 0, 23)> _
    Public Property AlertHoure() As Long
        Get
            Return _AlertHoure
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("AlertHoure", _AlertHoure, value)
        End Set
    End Property
    Dim _AlertMinute As Long
    ''' <summary>
    ''' Allows 0 through 59 inclusive, checked on save.
    ''' </summary>
    <RuleRange("AlertPeriodWeekly.AlertMinute", DefaultContexts.Save, 0, 59)> _
    Public Property AlertMinute() As Long
        Get
            Return _AlertMinute
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("AlertMinute", _AlertMinute, value)
        End Set
    End Property
    Public ReadOnly Property DisplayName() As String
        Get
            ' The enum is written through its ToString, so the caption shows the eDayOfWeek member
            ' name, followed by the hour and minute.
            Return String.Format("{0} napon, {1} óra {2} perckor", Me.DayOfWeek, Me.AlertHoure, Me.AlertMinute)
        End Get
    End Property


End Class
