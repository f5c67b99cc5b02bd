' Defines a persistent alert schedule whose AlertType decides which scheduling details apply and
' what its caption says. Because AlertType posts back immediately, the conditional appearance
' rules above the class re-run on each change and hide the child collections and properties that
' do not apply to the chosen numeric AlertType. The daily, weekly and monthly rows hang off three
' associations, and their association names must match the ones declared on the child classes.
' DisplayName is the default property, so it is the text shown wherever this object appears as a
' reference.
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

''' <summary>
''' The criteria compare AlertType with the numbers 0 to 5, so they must stay in step with the
''' eAlertType values. For 0, only the three collections are hidden. For 1, 2 or 3, everything
''' except the one matching collection is hidden. For 4 and 5, all collections and the day, hour and
''' minute fields are hidden.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DefaultProperty("DisplayName"), _
    Appearance("AlertPeriod - Hide properties without DisplayName, when AlartType=0 ", AppearanceItemType:="ViewItem", Criteria:="AlertType=0", TargetItems:="AlertPeriodDaily;AlertPeriodWeekly;AlertPeriodMonthly", Visibility:=ViewItemVisibility.Hide), _
    Appearance("AlertPeriod - Hide AlertPeriodWeekly;AlertPeriodMonthly;DateDayBefore;PeriodHour;PeriodMinute, when AlartType=1 ", AppearanceItemType:="ViewItem", Criteria:="AlertType=1", TargetItems:="AlertPeriodWeekly;AlertPeriodMonthly;DateDayBefore;PeriodHour;PeriodMinute", Visibility:=ViewItemVisibility.Hide), _
    Appearance("AlertPeriod - Hide AlertPeriodDaily;AlertPeriodMonthly;DateDayBefore;PeriodHour;PeriodMinute, when AlartType=2 ", AppearanceItemType:="ViewItem", Criteria:="AlertType=2", TargetItems:="AlertPeriodDaily;AlertPeriodMonthly;DateDayBefore;PeriodHour;PeriodMinute", Visibility:=ViewItemVisibility.Hide), _
    Appearance("AlertPeriod - Hide AlertPeriodDaily;AlertPeriodWeekly;DateDayBefore;PeriodHour;PeriodMinute, when AlartType=3 ", AppearanceItemType:="ViewItem", Criteria:="AlertType=3", TargetItems:="AlertPeriodDaily;AlertPeriodWeekly;DateDayBefore;PeriodHour;PeriodMinute", Visibility:=ViewItemVisibility.Hide), _
    Appearance("AlertPeriod - Hide XPCollections and properties, when AlartType in(4,5)", AppearanceItemType:="ViewItem", Criteria:="AlertType in (4,5)", TargetItems:="AlertPeriodDaily;AlertPeriodWeekly;AlertPeriodMonthly;DateDayBefore;PeriodHour;PeriodMinute", Visibility:=ViewItemVisibility.Hide)> _
Public Class AlertPeriod
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Starts at eNormal, so a new object shows the day-before, hour and minute fields.
    ''' </summary>
    Dim _AlertType As eAlertType = eAlertType.eNormal
    ''' <summary>
    ''' ImmediatePostData sends each change at once, so the appearance rules hide and show items
    ''' without a save.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property AlertType() As eAlertType
        Get
            Return _AlertType
        End Get
        Set(ByVal value As eAlertType)
            SetPropertyValue("AlertType", _AlertType, value)
        End Set
    End Property
    ''' <summary>
    ''' Starts at 1, so a new object counts one day before the deadline. Only the eNormal caption
    ''' reads it.
    ''' </summary>
    Dim _DateDayBefore As Long = 1
    Public Property DateDayBefore() As Long
        Get
            Return _DateDayBefore
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("DateDayBefore", _DateDayBefore, value)
        End Set
    End Property
    Dim _PeriodHour As Long = 1
    Public Property PeriodHour() As Long
        Get
            Return _PeriodHour
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("PeriodHour", _PeriodHour, value)
        End Set
    End Property
    Dim _PeriodMinute As Long = 0
    Public Property PeriodMinute() As Long
        Get
            Return _PeriodMinute
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("PeriodMinute", _PeriodMinute, value)
        End Set
    End Property

    ''' <summary>
    ''' Built afresh on each read from AlertType and, for eNormal only, the day, hour and minute
    ''' values.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            Dim ReturnValue As String = ""
            ' An AlertType that no Case matches falls through and returns the empty string.
            Select Case Me.AlertType
                Case eAlertType.eNormal
                    ' Reads the day field directly but the hour and minute through their
                    ' properties. With the defaults 1, 1 and 0 this gives "Határidő előtt 1
                    ' nappal, 1 óra és 0 percenként".
                    ReturnValue = String.Format("Határidő előtt {0} nappal, {1} óra és {2} percenként", _DateDayBefore, Me.PeriodHour, Me.PeriodMinute)
                Case eAlertType.eDaily
                    ReturnValue = String.Format("Naponta")
                Case eAlertType.eWeekly
                    ReturnValue = String.Format("Hetente")
                Case eAlertType.eMonthly
                    ReturnValue = String.Format("Havonta")
                Case eAlertType.eOnLoggedOn
                    ReturnValue = String.Format("Bejelentkezéskor")
                Case eAlertType.eOnLoggingOff
                    ReturnValue = String.Format("Kijelentkezéskor")
            End Select
            Return ReturnValue

        End Get
    End Property


    ''' <summary>
    ''' One-to-many side of the link set on AlertPeriodDaily.AlertPeriod. It is hidden from list and
    ''' lookup views, so it only shows in the detail view.
    ''' </summary>
    <Association("AlertPeriod-AlertPeriodDaily", GetType(AlertPeriodDaily)), VisibleInLookupListView(False), VisibleInListView(False)> _
    Public ReadOnly Property AlertPeriodDaily() As XPCollection(Of AlertPeriodDaily)
        Get
            ' GetCollection finds the association by this property name, so renaming the property
            ' means changing this string too.
            Return GetCollection(Of AlertPeriodDaily)("AlertPeriodDaily")
        End Get
    End Property

    <Association("AlertPeriod-AlertPeriodWeekly", GetType(AlertPeriodWeekly)), VisibleInLookupListView(False), VisibleInListView(False)> _
    Public ReadOnly Property AlertPeriodWeekly() As XPCollection(Of AlertPeriodWeekly)
        Get
            Return GetCollection(Of AlertPeriodWeekly)("AlertPeriodWeekly")
        End Get
    End Property

    <Association("AlertPeriod-AlertPeriodMonthly", GetType(AlertPeriodMonthly)), VisibleInLookupListView(False), VisibleInListView(False)> _
    Public ReadOnly Property AlertPeriodMonthly() As XPCollection(Of AlertPeriodMonthly)
        Get
            Return GetCollection(Of AlertPeriodMonthly)("AlertPeriodMonthly")
        End Get
    End Property


End Class
