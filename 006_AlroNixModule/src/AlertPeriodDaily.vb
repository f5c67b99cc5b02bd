' Holds one time-of-day entry in an AlertPeriod's daily collection. It is linked through the
' "AlertPeriod-AlertPeriodDaily" association, and its hour and minute are range-checked when
' saved.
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
Public Class AlertPeriodDaily
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _AlertPeriod As AlertPeriod
    ''' <summary>
    ''' The association name must match the one on AlertPeriod.AlertPeriodDaily. Setting this
    ''' property adds the row to that parent's collection.
    ''' </summary>
    <Association("AlertPeriod-AlertPeriodDaily", GetType(AlertPeriod))> _
    Public Property AlertPeriod() As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(ByVal value As AlertPeriod)
            SetPropertyValue("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property
    ''' <summary>
    ''' Stored next to the hour and minute, but DisplayName does not read it.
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
    ''' The range rule runs only in the Save context, so a value such as 24 can be typed in and is
    ''' rejected only when the object is saved.
    ''' </summary>
    <RuleRange("AlertPeriodDaily.AlertHoure", DefaultContexts.Save, 0, 23)> _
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
    ''' Allows 0 through 59 inclusive, checked on save like the hour.
    ''' </summary>
    <RuleRange("AlertPeriodDaily.AlertMinute", DefaultContexts.Save, 0, 59)> _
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
            ' For an hour of 8 and a minute of 5, this gives "8 óra 5 perckor".
            Return String.Format("{0} óra {1} perckor", Me.AlertHoure, Me.AlertMinute)

        End Get
    End Property


End Class
